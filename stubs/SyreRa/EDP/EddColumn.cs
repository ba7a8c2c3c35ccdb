// Stand-in for the host's EDD column: a DataColumn with its enumeration (values and the separator
// of multi-value entries) and its lookup (rows of the valid values, searchable by key).
using System;
using System.Data;

namespace SyreRa.EDP
{
    public class EddColumn : DataColumn
    {
        public class EddEnumeration
        {
            public string Separator { get; set; }
        }

        public EddEnumeration Enumeration { get; set; }
        public DataView Lookup { get; set; }

        public EddColumn() { }
        public EddColumn(string name, Type type) : base(name, type) { }
    }
}
