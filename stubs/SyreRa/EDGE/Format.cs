// Stand-in for the host's format: the EDD definition (.xsd), its reference values (.rvf), its configuration and format info.
using System.Windows.Forms;
using SyreRa.EDP;
namespace SyreRa.EDGE
{
    public class Format
    {
        public Format(string xsdPath, string name, Control parent, string rvfPath)
        {
            Name = name;
            Edd = new EddFormatDefinition(xsdPath);
            Rvf = new EddPackage(rvfPath);
            Config = new FormatConfig(Edd);
            FormatInfo = new FormatInfoEQEDD();
        }

        public string Name { get; private set; }
        public EddFormatDefinition Edd { get; private set; }
        public EddPackage Rvf { get; private set; }
        public FormatConfig Config { get; private set; }
        public FormatInfoEQEDD FormatInfo { get; set; }
    }
}
