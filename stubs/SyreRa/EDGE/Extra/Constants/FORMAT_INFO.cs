// Stand-in for the host's format constants: the format now open.
namespace SyreRa.EDGE.Extra.Constants
{
    public static class FORMAT_INFO
    {
        public static Format Format { get; set; }
    }
}
