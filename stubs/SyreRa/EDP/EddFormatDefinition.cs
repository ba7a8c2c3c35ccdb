// Stand-in for the host's EDD format definition: a DataSet whose tables and columns come from the
// format's schema (.xsd), with the schema and its includes (the -enum settings) kept in Schema, and
// the package of reference values read from the .rvf file beside the schema.
using System.Collections;
using System.Data;
using System.Linq;
using System.IO;
using System.Xml;
using System.Xml.Schema;

namespace SyreRa.EDP
{
    public class EddFormatDefinition : EddBase
    {
        public XmlSchema Schema { get; private set; }
        public string FileName { get; private set; }
        public string Name { get { return Schema != null ? Schema.Id : DataSetName; } }

        public EddFormatDefinition() { }

        /// <summary>Reads the format's schema: tables and columns, and the includes compiled so that
        /// each XmlSchemaInclude holds its schema.</summary>
        public EddFormatDefinition(string schemaFile)
        {
            FileName = Path.GetFullPath(schemaFile);
            using (var reader = XmlReader.Create(FileName))
                Schema = XmlSchema.Read(reader, null);
            Schema.SourceUri = new System.Uri(FileName).AbsoluteUri;
            var set = new XmlSchemaSet { XmlResolver = new XmlUrlResolver() };
            set.Add(Schema);
            set.Compile();
            ReadTables(FileName);
            DataSetName = Schema.Id ?? Path.GetFileNameWithoutExtension(FileName);
            package = EddPackage.Read(Path.ChangeExtension(FileName, ".rvf"));
        }
    
        /// <summary>The format's tables, as EddTables.</summary>
        public class EddTableCollection : IEnumerable
        {
            private readonly DataTableCollection _tables;
            public EddTableCollection(DataTableCollection tables) { _tables = tables; }
            public EddTable this[string name] { get { return _tables[name] as EddTable; } }
            public bool Contains(string name) { return _tables.Contains(name); }
            public IEnumerator GetEnumerator() { return _tables.GetEnumerator(); }
        }

        public new EddTableCollection Tables { get { return new EddTableCollection(base.Tables); } }
        public EddPackage package { get; set; }
        public EddCustomHandler CustomHandler { get; set; }
        public string[] CommentIndicator { get; set; } = { "#" };

        public EddTable GetTable(string name) { return Tables[name] as EddTable; }

        /// <summary>A row whose first column starts with a comment indicator.</summary>
        public bool IsCommentRow(DataRow row)
        {
            string first = row.Table.Columns.Count > 0 ? row[0].ToString() : "";
            return CommentIndicator.Any(i => i.Length > 0 && first.StartsWith(i));
        }

        /// <summary>Reads the schema's tables as EddTables (columns as EddColumns), with their keys and relations.</summary>
        private void ReadTables(string schemaFile)
        {
            var read = new DataSet();
            read.ReadXmlSchema(schemaFile);
            foreach (DataTable t in read.Tables)
            {
                var et = new EddTable(t.TableName) { Namespace = t.Namespace };
                foreach (DataColumn c in t.Columns)
                {
                    var ec = new EddColumn(c.ColumnName, c.DataType) { AllowDBNull = c.AllowDBNull, MaxLength = c.MaxLength,
                        DefaultValue = c.DefaultValue, ColumnMapping = c.ColumnMapping, Caption = c.Caption,
                        AutoIncrement = c.AutoIncrement, Namespace = c.Namespace };
                    foreach (var k in c.ExtendedProperties.Keys) ec.ExtendedProperties[k] = c.ExtendedProperties[k];
                    et.Columns.Add(ec);
                }
                et.PrimaryKey = t.PrimaryKey.Select(c => et.Columns[c.ColumnName]).ToArray();
                foreach (var k in t.ExtendedProperties.Keys) et.ExtendedProperties[k] = t.ExtendedProperties[k];
                base.Tables.Add(et);
            }
            foreach (DataRelation r in read.Relations)
                Relations.Add(new DataRelation(r.RelationName,
                    r.ParentColumns.Select(c => base.Tables[c.Table.TableName].Columns[c.ColumnName]).ToArray(),
                    r.ChildColumns.Select(c => base.Tables[c.Table.TableName].Columns[c.ColumnName]).ToArray(),
                    r.ChildKeyConstraint != null) { Nested = r.Nested });
        }
    }
}
