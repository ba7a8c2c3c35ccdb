// Stand-in for the host's per-table EDD properties: whether a table is a lookup (reference) table,
// kept in the table's extended properties (EddProperties.IsLookup(table) = True).
using System.Data;

namespace SyreRa.EDP
{
    public static class EddProperties
    {
        public class TableFlag
        {
            private readonly string _key;
            public TableFlag(string key) { _key = key; }
            public bool this[DataTable table]
            {
                get { return table.ExtendedProperties[_key] as bool? == true; }
                set { table.ExtendedProperties[_key] = value; }
            }
        }

        public static readonly TableFlag IsLookup = new TableFlag("IsLookup");
    }
}
