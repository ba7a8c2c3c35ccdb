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
        public string Filename { get; private set; }
        public string Name { get { return Schema != null ? Schema.Id : DataSetName; } }

        public EddFormatDefinition() { }

        /// <summary>Reads the format's schema: tables and columns, and the includes compiled so that
        /// each XmlSchemaInclude holds its schema.</summary>
        public EddFormatDefinition(string schemaFile)
        {
            Filename = Path.GetFullPath(schemaFile);
            ReadSchema();
            var read = new DataSet();
            read.ReadXmlSchema(Filename);
            ReadTables(read);
            DataSetName = Schema.Id ?? Path.GetFileNameWithoutExtension(Filename);
            package = EddPackage.Read(Path.ChangeExtension(Filename, ".rvf"));
        }

        private void ReadSchema()
        {
            using (var reader = XmlReader.Create(Filename))
                Schema = XmlSchema.Read(reader, null);
            Schema.SourceUri = new System.Uri(Filename).AbsoluteUri;
            var set = new XmlSchemaSet { XmlResolver = new XmlUrlResolver() };
            set.Add(Schema);
            set.Compile();
        }

        /// <summary>Loads the definition of an EDD (the format schema, or an EDD saved with its schema):
        /// EddTables of EddColumns, with lookups (msprop:Lookup) resolved in the reference values.</summary>
        public void Load(string eddFile, EddPackage rvf)
        {
            Filename = Path.GetFullPath(eddFile);
            var read = new DataSet();
            if (Path.GetExtension(eddFile).ToLower() == ".xsd") { ReadSchema(); read.ReadXmlSchema(Filename); }
            else read.ReadXml(Filename, XmlReadMode.ReadSchema);
            ReadTables(read);
            DataSetName = Schema != null ? Schema.Id : read.DataSetName;
            foreach (DataTable t in base.Tables)
                foreach (EddColumn c in t.Columns)
                {
                    string lookup = c.ExtendedProperties["Lookup"] as string;
                    if (lookup != null && rvf != null && rvf.Tables.Contains(lookup))
                        c.Lookup = new EddColumn.EddLookup(rvf.Tables[lookup], c.ExtendedProperties["LookupColumn"] as string) { IncludeColumns = c.ExtendedProperties["IncludeColumns"] as string ?? string.Empty };
                }
        }
    
        /// <summary>The format's tables, as EddTables.</summary>
        public class EddTableCollection : IEnumerable
        {
            private readonly DataTableCollection _tables;
            public EddTableCollection(DataTableCollection tables) { _tables = tables; }
            public EddTable this[string name] { get { return _tables[name] as EddTable; } }
            public EddTable this[int index] { get { return _tables[index] as EddTable; } }
            public int Count { get { return _tables.Count; } }
            public void Remove(string name) { _tables.Remove(name); }
            public void Remove(DataTable table) { _tables.Remove(table); }
            public bool Contains(string name) { return _tables.Contains(name); }
            public IEnumerator GetEnumerator() { return _tables.GetEnumerator(); }
        }

        public new EddTableCollection Tables { get { return new EddTableCollection(base.Tables); } }
        public EddPackage package { get; set; }
        public EddCustomHandler CustomHandler { get; set; }
        public string[] CommentIndicator { get; set; } = { "#" };

        /// <summary>Saves the signed EDD: a .zip file holds the EDD (with its schema) and its signature,
        /// another file the EDD alone, the signature in its properties.</summary>
        public bool SignAndSave(string fileName, string user, string hashedPassword, string dateFormat, string timeFormat)
        {
            Sign(user, hashedPassword, dateFormat, timeFormat);
            if (!fileName.EndsWith(".zip", System.StringComparison.OrdinalIgnoreCase)) WriteXml(fileName, XmlWriteMode.WriteSchema);
            else using (var file = File.Create(fileName)) WriteZip(file, Path.GetFileNameWithoutExtension(fileName));
            return true;
        }

        /// <summary>Writes the zip of the signed EDD and its signature to the stream.</summary>
        public bool SignAndSave(MemoryStream stream, string user, string hashedPassword, string dateFormat, string timeFormat)
        {
            Sign(user, hashedPassword, dateFormat, timeFormat);
            WriteZip(stream, Name);
            return true;
        }

        /// <summary>name.edd (the EDD with its schema) and name.sig: signer, time, the EDD's SHA-256, the password hash.</summary>
        private void WriteZip(Stream stream, string name)
        {
            var edd = new MemoryStream();
            WriteXml(edd, XmlWriteMode.WriteSchema);
            using (var zip = new System.IO.Compression.ZipArchive(stream, System.IO.Compression.ZipArchiveMode.Create, true))
            {
                using (Stream s = zip.CreateEntry(name + ".edd").Open()) s.Write(edd.ToArray(), 0, (int)edd.Length);
                using (var w = new StreamWriter(zip.CreateEntry(name + ".sig").Open()))
                    w.Write(string.Join("\n", ExtendedProperties["signed_by"], ExtendedProperties["signed_at"],
                        System.BitConverter.ToString(System.Security.Cryptography.SHA256.Create().ComputeHash(edd.ToArray())).Replace("-", ""), ExtendedProperties["signature"]));
            }
        }

        private void Sign(string user, string hashedPassword, string dateFormat, string timeFormat)
        {
            ExtendedProperties["signed_by"] = user;
            ExtendedProperties["signature"] = hashedPassword;
            ExtendedProperties["signed_at"] = System.DateTime.Now.ToString((dateFormat + " " + timeFormat).Trim());
        }

        public EddTable GetTable(string name) { return Tables[name] as EddTable; }

        /// <summary>A row whose first column starts with a comment indicator.</summary>
        public bool IsCommentRow(DataRow row)
        {
            string first = row.Table.Columns.Count > 0 ? row[0].ToString() : "";
            return CommentIndicator.Any(i => i.Length > 0 && first.StartsWith(i));
        }

        /// <summary>Reads the schema's tables as EddTables (columns as EddColumns), with their keys and relations; a required
        /// column (IsRequired) takes nulls while rows are typed, and keys are not enforced then.</summary>
        private void ReadTables(DataSet read)
        {
            var elements = new System.Collections.Generic.Dictionary<string, XmlSchemaElement>();
            if (Schema != null)
                foreach (XmlSchemaElement root in Schema.Elements.Values)
                    foreach (XmlSchemaElement table in Children(root))
                        foreach (XmlSchemaElement column in Children(table))
                            elements[table.Name + "." + column.Name] = column;
            foreach (DataTable t in read.Tables)
            {
                var et = new EddTable(t.TableName) { Namespace = t.Namespace };
                foreach (DataColumn c in t.Columns)
                {
                    var ec = new EddColumn(c.ColumnName, c.DataType) { AllowDBNull = true, MaxLength = c.MaxLength,
                        DefaultValue = c.DefaultValue, ColumnMapping = c.ColumnMapping, Caption = c.Caption,
                        AutoIncrement = c.AutoIncrement, Namespace = c.Namespace };
                    foreach (var k in c.ExtendedProperties.Keys) ec.ExtendedProperties[k] = c.ExtendedProperties[k];
                    ec.DefinedLength = c.MaxLength;
                    if (c.DataType == typeof(System.DateTime)) ec.DateTimeType = EddColumn.DateTimeTypes.datetime;
                    XmlSchemaElement element;
                    elements.TryGetValue(t.TableName + "." + c.ColumnName, out element);
                    ec.Element = element;
                    var type = element == null ? null : element.ElementSchemaType as XmlSchemaSimpleType;
                    if (type != null)
                    {
                        var restriction = type.Content as XmlSchemaSimpleTypeRestriction;
                        var values = new System.Collections.Generic.List<string>();
                        if (restriction != null)
                            foreach (var facet in restriction.Facets)
                                if (facet is XmlSchemaEnumerationFacet) values.Add(((XmlSchemaEnumerationFacet)facet).Value);
                        if (values.Count > 0) ec.Enumeration = new EddColumn.EddEnumeration(values);
                    }
                    et.Columns.Add(ec);
                }
                et.PrimaryKey = t.PrimaryKey.Select(c => et.Columns[c.ColumnName]).ToArray();
                foreach (var k in t.ExtendedProperties.Keys) et.ExtendedProperties[k] = t.ExtendedProperties[k];
                base.Tables.Add(et);
            }
            EnforceConstraints = false;
            foreach (DataRelation r in read.Relations)
                Relations.Add(new DataRelation(r.RelationName,
                    r.ParentColumns.Select(c => base.Tables[c.Table.TableName].Columns[c.ColumnName]).ToArray(),
                    r.ChildColumns.Select(c => base.Tables[c.Table.TableName].Columns[c.ColumnName]).ToArray(),
                    r.ChildKeyConstraint != null) { Nested = r.Nested });
        }

        private static System.Collections.Generic.IEnumerable<XmlSchemaElement> Children(XmlSchemaElement element)
        {
            var complex = element.ElementSchemaType as XmlSchemaComplexType;
            var group = complex == null ? null : complex.ContentTypeParticle as XmlSchemaGroupBase;
            if (group != null)
                foreach (var item in group.Items)
                    if (item is XmlSchemaElement) yield return (XmlSchemaElement)item;
        }
    }
}
