// Stand-in for the host's probe model.
namespace SyreRa.EDGE.Probes
{
    public class ProbeModel
    {
        public string modelName;
    }
}
