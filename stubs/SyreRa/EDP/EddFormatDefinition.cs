// Stand-in for the host's EDD format definition: a DataSet whose tables and columns come from the
// format's schema (.xsd), with the schema and its includes (the -enum settings) kept in Schema.
using System.Data;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Schema;

namespace SyreRa.EDP
{
    public class EddFormatDefinition : DataSet
    {
        public XmlSchema Schema { get; private set; }
        public string FileName { get; private set; }
        public string Filename { get { return FileName; } }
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
        }

        /// <summary>Loads the definition of an EDD (the format schema, or an EDD saved with its schema):
        /// EddTables of EddColumns, with lookups resolved in the reference values.</summary>
        public void Load(string eddFile, EddPackage rvf)
        {
            DataSet source = new DataSet();
            if (Path.GetExtension(eddFile).ToLower() == ".xsd") { var def = new EddFormatDefinition(eddFile); Schema = def.Schema; source = def; }
            else source.ReadXml(eddFile, XmlReadMode.ReadSchema);
            FileName = Path.GetFullPath(eddFile);
            DataSetName = Schema != null ? Schema.Id : source.DataSetName;
            var root = Schema == null ? null : Schema.Elements.Values.OfType<XmlSchemaElement>().FirstOrDefault();
            foreach (DataTable t in source.Tables)
            {
                var table = new EddTable(t.TableName);
                foreach (object k in t.ExtendedProperties.Keys) table.ExtendedProperties[k] = t.ExtendedProperties[k];
                var tableElement = Child(root, t.TableName);
                foreach (DataColumn c in t.Columns)
                {
                    var column = new EddColumn(c.ColumnName, c.DataType) { DefaultValue = c.DefaultValue, Element = Child(tableElement, c.ColumnName) };
                    var type = column.Element == null ? null : column.Element.ElementSchemaType as XmlSchemaSimpleType;
                    var restriction = type == null ? null : type.Content as XmlSchemaSimpleTypeRestriction;
                    if (restriction != null && restriction.Facets.OfType<XmlSchemaEnumerationFacet>().Any()) column.Enumeration = type;
                    string lookup = c.ExtendedProperties["Lookup"] as string;
                    if (lookup != null && rvf != null && rvf.Tables.Contains(lookup))
                        column.Lookup = new EddLookup { Table = rvf.Tables[lookup], TargetColumn = c.ExtendedProperties["LookupColumn"] as string, IncludeColumns = c.ExtendedProperties["IncludeColumns"] as string ?? string.Empty };
                    table.Columns.Add(column);
                }
                Tables.Add(table);
            }
        }

        private static XmlSchemaElement Child(XmlSchemaElement parent, string name)
        {
            var type = parent == null ? null : parent.ElementSchemaType as XmlSchemaComplexType;
            var group = type == null ? null : type.ContentTypeParticle as XmlSchemaGroupBase;
            return group == null ? null : group.Items.OfType<XmlSchemaElement>().FirstOrDefault(e => e.Name == name);
        }
    }
}
