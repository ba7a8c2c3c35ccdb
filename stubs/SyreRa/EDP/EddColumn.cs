// Stand-in for the host's EDD column: a DataColumn with the schema's enumeration (its values and the
// separator of multi-value entries), its lookup (rows of the valid values, searchable by key),
// defined length, date/time kind and schema element.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;

namespace SyreRa.EDP
{
    public class EddColumn : DataColumn
    {
        public enum DateTimeTypes { none, date, time, datetime }

        public class EddEnumeration : List<string>
        {
            public EddEnumeration(IEnumerable<string> values) : base(values) { }
            public string Separator { get; set; }
        }

        /// <summary>The valid values of a column: rows of a table, keyed and listed by the target column.</summary>
        public class EddLookup : IEnumerable
        {
            public EddLookup(DataTable table, string targetColumn)
            {
                Table = table;
                TargetColumn = targetColumn;
            }

            public DataTable Table { get; private set; }
            public string TargetColumn { get; private set; }
            public string IncludeColumns { get; set; }
            public DataRowView[] FindRows(object key) { return new DataView(Table, null, TargetColumn, DataViewRowState.CurrentRows).FindRows(key); }

            public IEnumerator GetEnumerator()
            {
                foreach (DataRow row in Table.Rows)
                    if (row.RowState != DataRowState.Deleted) yield return row[TargetColumn].ToString();
            }
        }

        public EddColumn() { }
        public EddColumn(string name, Type type) : base(name, type) { }

        public EddEnumeration Enumeration { get; set; }
        public EddLookup Lookup { get; set; }
        public System.Xml.Schema.XmlSchemaElement Element { get; set; }
        public bool IsRequired { get { return Element != null && Element.MinOccurs > 0; } }
        public int DefinedLength { get; set; }
        public DateTimeTypes DateTimeType { get; set; }
    }
}
