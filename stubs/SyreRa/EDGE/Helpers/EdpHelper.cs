// Stand-in for the host's EDP helper: value lists filled from the format's enumerations.
using System.Linq;
using System.Xml.Schema;
using Infragistics.Win;

namespace SyreRa.EDGE.Helpers
{
    public static class EdpHelper
    {
        /// <summary>Adds the values of the enumeration type named enumName (in the format schema or its includes).</summary>
        public static void PopulateValueListFromEnumeration(ref Format format, string enumName, ref ValueList list)
        {
            var schemas = new[] { format.Edd.Schema }.Concat(format.Edd.Schema.Includes.OfType<XmlSchemaExternal>().Select(i => i.Schema)).Where(s => s != null);
            foreach (var type in schemas.SelectMany(s => s.Items.OfType<XmlSchemaSimpleType>()).Where(t => t.Name == enumName))
                foreach (var facet in ((XmlSchemaSimpleTypeRestriction)type.Content).Facets.OfType<XmlSchemaEnumerationFacet>())
                    list.ValueListItems.Add(facet.Value, facet.Value);
        }
    }
}
