// Stand-in for the host's opened format: its folder and EDD definition.
using SyreRa.EDP;

namespace SyreRa.EDGE
{
    public class Format
    {
        public string Folder { get; set; }
        public EddFormatDefinition Edd { get; set; }
        public EddPackage Rvf { get { return Edd == null ? null : Edd.package; } }
    }
}
