// Stand-in for the host's EDD table: a DataTable of EddColumns.
using System.Data;

namespace SyreRa.EDP
{
    public class EddTable : DataTable
    {
        public EddTable(string name) : base(name) { }
    }
}
