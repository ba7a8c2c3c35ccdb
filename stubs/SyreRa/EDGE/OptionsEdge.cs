// Stand-in for the host's program options.
namespace SyreRa.EDGE
{
    public class OptionsEdge
    {
        private static readonly OptionsEdge _instance = new OptionsEdge();
        public static OptionsEdge GetInstance() { return _instance; }
        public bool EddTaskCodeRequired { get; set; }
    }
}
