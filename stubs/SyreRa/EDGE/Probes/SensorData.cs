// Stand-in for the host's probe reading.
namespace SyreRa.EDGE.Probes
{
    public class SensorData
    {
    }
}
