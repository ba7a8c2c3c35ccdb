// Stand-in for the host's sensor reading: the probe, the time, named values with units, and the
// sample's metadata.
using System;
using System.Collections.Generic;

namespace SyreRa.EDGE.Probes
{
    public class SensorDataEntry
    {
        public struct SampleMetaData
        {
            public string Name;
            public string Value;
            public bool SampleParam;
        }

        public class Reading { public string Name; public string Value; public string Unit; }

        public ProbeModel Model { get; private set; }
        public DateTime Time { get; private set; }
        public List<Reading> Readings { get; } = new List<Reading>();
        private readonly List<SampleMetaData> _metaData = new List<SampleMetaData>();

        public SensorDataEntry(ProbeModel model, DateTime time) { Model = model; Time = time; }

        public List<SampleMetaData> MetaData() { return _metaData; }
        public void AddEntry(string name, string value, string unit) { Readings.Add(new Reading { Name = name, Value = value, Unit = unit }); }
    }
}
