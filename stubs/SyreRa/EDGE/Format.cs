// Stand-in for the host's open format: its EDD definition, reference values, configuration and format info.
using SyreRa.EDP;
namespace SyreRa.EDGE
{
    public class Format
    {
        public EddFormatDefinition Edd { get; set; }
        public EddPackage Rvf { get; set; }
        public FormatConfig Config { get; set; } = new FormatConfig();
        public FormatInfoEQEDD FormatInfo { get; set; }
        public string FormatName { get { return Edd == null ? null : Edd.Name; } }
    }
}
