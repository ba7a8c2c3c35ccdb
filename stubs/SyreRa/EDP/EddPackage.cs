// Stand-in for the host's EDD package (e.g. the format's reference values, .rvf): a DataSet read
// from its XML file.
using System.Data;
using System.IO;

namespace SyreRa.EDP
{
    public class EddPackage : DataSet
    {
        public EddPackage() { }

        public EddPackage(string file)
        {
            if (File.Exists(file)) ReadXml(file);
        }
    }
}
