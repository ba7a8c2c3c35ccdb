// Stand-in for the host's EDD format definition: a DataSet whose tables and columns come from the
// format's schema (.xsd), with the schema and its includes (the -enum settings) kept in Schema.
using System.Data;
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
            ReadEddTables();
            DataSetName = Schema.Id ?? Path.GetFileNameWithoutExtension(FileName);
        }
    
        /// <summary>Tables and columns of the schema as EddTables of EddColumns; a column typed by
        /// a simple type with enumeration facets (e.g. from the -enum include) lists them.</summary>
        private void ReadEddTables()
        {
            var plain = new DataSet();
            plain.ReadXmlSchema(FileName);
            var types = new System.Collections.Generic.Dictionary<string, XmlSchemaSimpleType>();
            foreach (XmlSchemaElement root in Schema.Elements.Values)
                foreach (XmlSchemaElement table in Children(root))
                    foreach (XmlSchemaElement column in Children(table))
                        if (column.ElementSchemaType is XmlSchemaSimpleType)
                            types[table.Name + "." + column.Name] = (XmlSchemaSimpleType)column.ElementSchemaType;
            foreach (DataTable source in plain.Tables)
            {
                var table = new EddTable(source.TableName);
                foreach (DataColumn c in source.Columns)
                {
                    var column = new EddColumn(c.ColumnName, c.DataType) { Caption = c.Caption, DefaultValue = c.DefaultValue, AllowDBNull = c.AllowDBNull, DefinedLength = c.MaxLength };
                    if (c.DataType == typeof(System.DateTime)) column.DateTimeType = EddColumn.DateTimeTypes.datetime;
                    XmlSchemaSimpleType type;
                    if (types.TryGetValue(source.TableName + "." + c.ColumnName, out type))
                    {
                        var restriction = type.Content as XmlSchemaSimpleTypeRestriction;
                        var values = new System.Collections.Generic.List<string>();
                        if (restriction != null)
                            foreach (var facet in restriction.Facets)
                                if (facet is XmlSchemaEnumerationFacet) values.Add(((XmlSchemaEnumerationFacet)facet).Value);
                        if (values.Count > 0) column.Enumeration = values;
                    }
                    table.Columns.Add(column);
                }
                Tables.Add(table);
            }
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
