// Stand-in for the host's EDD package of a format: reference values and database tables (a
// DataSet), the database connection and the current batch.
using System.IO;

namespace SyreRa.EDP
{
    public class EddPackage : SyreRa.EDD.Common.EDDPackage
    {
        public SyreRa.Common.Data.Connection Connection { get; set; }
        public object eBatch { get; set; }

        /// <summary>The package with the format's reference values (a DataSet XML file), if there is one.</summary>
        public static EddPackage Read(string rvfFile)
        {
            var package = new EddPackage();
            if (File.Exists(rvfFile)) package.ReadXml(rvfFile);
            return package;
        }
    }
}
