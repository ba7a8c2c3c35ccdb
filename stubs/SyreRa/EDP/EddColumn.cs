// Stand-in for the host's EDD column: a DataColumn with its schema element, enumeration and lookup.
using System.Xml.Schema;

namespace SyreRa.EDP
{
    public class EddColumn : System.Data.DataColumn
    {
        public EddColumn(string name, System.Type type) : base(name, type) { }
        public XmlSchemaElement Element { get; set; }
        /// <summary>The enumeration type of the column, if its type lists values.</summary>
        public XmlSchemaSimpleType Enumeration { get; set; }
        public EddLookup Lookup { get; set; }
        public bool IsRequired { get { return Element != null && Element.MinOccurs > 0; } }
    }
}
