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
            ReadXmlSchema(FileName);
            DataSetName = Schema.Id ?? Path.GetFileNameWithoutExtension(FileName);
        }
    }
}
