// Stand-in for the host's EDD column: a DataColumn with the schema's enumeration, lookup list,
// defined length and date/time kind.
using System.Collections;
using System.Data;

namespace SyreRa.EDP
{
    public class EddColumn : DataColumn
    {
        public enum DateTimeTypes { none, date, time, datetime }

        public EddColumn(string name, System.Type type) : base(name, type) { }

        public IEnumerable Enumeration { get; set; }
        public IEnumerable Lookup { get; set; }
        public int DefinedLength { get; set; }
        public DateTimeTypes DateTimeType { get; set; }
    }
}
