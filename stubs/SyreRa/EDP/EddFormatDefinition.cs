// Stand-in for the host's EDD format definition: a DataSet whose tables and columns come from the
// format's schema (.xsd), with the schema and its includes (the -enum settings) kept in Schema.
using System;
using System.Data;
using System.Linq;
using System.IO;
using System.Xml;
using System.Xml.Schema;

namespace SyreRa.EDP
{
    public class EddFormatDefinition : DataSet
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
            ReadXmlSchema(FileName);
            DataSetName = Schema.Id ?? Path.GetFileNameWithoutExtension(FileName);
            UseEddTables();
        }

        /// <summary>The format's custom handler (set by the host when it opens the format).</summary>
        public EddCustomHandler CustomHandler { get; set; }
        /// <summary>The reference-value package of the format.</summary>
        public EddPackage package { get; set; } = new EddPackage();
        /// <summary>A row whose first column starts with this text is a comment row.</summary>
        public string CommentIndicator { get; set; } = "#";
        public bool IsCommentRow(DataRow row)
        {
            if (row.RowState == DataRowState.Deleted || row.Table.Columns.Count == 0) return false;
            return Convert.ToString(row[0]).StartsWith(CommentIndicator, StringComparison.Ordinal);
        }
        /// <summary>Saves the EDD signed by the user (signature signatures come later).</summary>
        public bool SignAndSave(string fileName, string user, string hashedPassword, string dateFormat, string timeFormat)
        {
            throw new NotImplementedException("SignAndSave");
        }
        public bool SignAndSave(MemoryStream stream, string user, string hashedPassword, string dateFormat, string timeFormat)
        {
            throw new NotImplementedException("SignAndSave");
        }

        /// <summary>Replaces the tables read from the schema by EddTables (group from the table's msprop:Group).</summary>
        private void UseEddTables()
        {
            Relations.Clear();
            foreach (DataTable t in Tables.Cast<DataTable>().ToList())
            {
                foreach (var fk in t.Constraints.OfType<ForeignKeyConstraint>().ToList()) t.Constraints.Remove(fk);
                var e = new EddTable(t.TableName) { Group = t.ExtendedProperties["Group"] as string ?? "" };
                e.Merge(t, false, MissingSchemaAction.AddWithKey);
                Tables.Remove(t);
                Tables.Add(e);
            }
        }
    }
}
