// Stand-in for the host's probe reading.
using System.Collections.Generic;
namespace SyreRa.EDGE.Probes
{
    public class SensorData
    {
        public List<SensorDataEntry> Entries { get; } = new List<SensorDataEntry>();
    }
}
