// Stand-in for the host's probe reading entry: a parameter and its value.
namespace SyreRa.EDGE.Probes
{
    public class SensorDataEntry
    {
    }
}
