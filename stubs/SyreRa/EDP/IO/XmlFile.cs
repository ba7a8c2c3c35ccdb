// Stand-in for the host's XML EDD loader: DataSet XML read into the format's tables.
using System.Data;
using System.Linq;

namespace SyreRa.EDP.IO
{
    public static class XmlFile
    {
        public static bool LoadFile(string filename, EddFormatDefinition efd)
        {
            var tables = efd.Tables.OfType<EddTable>().ToList();
            tables.ForEach(t => t.InitializeLoad());
            try { efd.ReadXml(filename, XmlReadMode.IgnoreSchema); }
            finally { tables.ForEach(t => t.FinalizeLoad()); }
            return true;
        }
    }
}
