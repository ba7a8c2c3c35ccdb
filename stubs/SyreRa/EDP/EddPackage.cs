// Stand-in for the host's EDD package of a format: reference values (.rvf, read from its XML file)
// and database tables (a DataSet), the database connection and the current batch.
using System.IO;

namespace SyreRa.EDP
{
    public class EddPackage : SyreRa.EDD.Common.EDDPackage
    {
        public SyreRa.Common.Data.Connection Connection { get; set; }
        public object eBatch { get; set; }

        public EddPackage() { }

        public EddPackage(string file)
        {
            if (File.Exists(file)) ReadXml(file);
        }
    }
}
