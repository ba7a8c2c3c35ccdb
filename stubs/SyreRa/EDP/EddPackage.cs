// Stand-in for the host's EDD package of a format: reference values and database tables (a
// DataSet), the database connection and the current batch.
namespace SyreRa.EDP
{
    public class EddPackage : SyreRa.EDD.Common.EDDPackage
    {
        public SyreRa.Common.Data.Connection Connection { get; set; }
        public object eBatch { get; set; }
    }
}
