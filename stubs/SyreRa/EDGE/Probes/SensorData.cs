// Stand-in for the host's sensor data handed to a tab: a list of timed readings.
using System.Collections.Generic;

namespace SyreRa.EDGE.Probes
{
    public class SensorData
    {
        public List<SensorDataEntry> Entries { get; } = new List<SensorDataEntry>();
        public void AddSensorDataEntry(SensorDataEntry entry) { Entries.Add(entry); }
    }
}
