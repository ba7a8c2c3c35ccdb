/*
 * Reads the enumeration values of two named simple types from the included schemas of an EDD
 * format definition. Both methods scan every include whose location contains "-enum" in any letter
 * case, look for a simple type with the exact name, and return its trimmed, non-blank enumeration
 * values in schema order. The search stops at the first type with that name; if none is found the
 * result is an empty list.
 */
using System.Collections.Generic;
using System.Xml.Schema;
using SyreRa.EDP;

namespace EDGE.CustomForms.Helpers
{
    public class EnumSettingsHelper
    {
        public static List<string> GetCOCGroups(EddFormatDefinition efd)
        {
            List<string> cocGroups = new List<string>();

            // Only includes are scanned, not types declared directly in the main schema.
            foreach (XmlSchemaObject schemaObject in efd.Schema.Includes)
            {
                var include = schemaObject as XmlSchemaInclude;
                // ToLower makes the match case-insensitive, so a location ending in "-ENUM.xsd"
                // also matches.
                if (include != null && include.SchemaLocation.ToLower().Contains("-enum"))
                {
                    foreach (XmlSchemaObject includeSchemaObject in include.Schema.Items)
                    {
                        // Items of a matching include that are not simple types are skipped;
                        // the matching type is read as restriction content.
                        var simpleType = includeSchemaObject as XmlSchemaSimpleType;
                        var typeName = simpleType != null ? simpleType.Name : null;
                        // The name comparison is case-sensitive.
                        if (typeName == "coc_groups")
                        {
                            // The cast requires a type defined by restriction; list or union
                            // content would throw an InvalidCastException.
                            foreach (XmlSchemaObject enumerations in ((XmlSchemaSimpleTypeRestriction)simpleType.Content).Facets)
                            {
                                // Only enumeration facets count; other facets such as patterns or
                                // lengths are ignored.
                                if (enumerations.GetType().Name == "XmlSchemaEnumerationFacet")
                                {
                                    string val = ((XmlSchemaEnumerationFacet)enumerations).Value.Trim();
                                    // Values that are empty after trimming are dropped.
                                    if (val.Length > 0)
                                    {
                                        cocGroups.Add(val);
                                    }
                                }
                            }
                            // Returns at the first matching type even if later includes define the
                            // same name.
                            return cocGroups;
                        }
                    }
                }
            }
            return cocGroups;
        }

        /// <summary>
        /// Same search as GetCOCGroups, for the type named coc_members.
        /// </summary>
        public static List<string> GetCOCMembers(EddFormatDefinition efd)
        {
            List<string> cocMembers = new List<string>();

            foreach (XmlSchemaObject schemaObject in efd.Schema.Includes)
            {
                var include = schemaObject as XmlSchemaInclude;
                if (include != null && include.SchemaLocation.ToLower().Contains("-enum"))
                {
                    foreach (XmlSchemaObject includeSchemaObject in include.Schema.Items)
                    {
                        var simpleType = includeSchemaObject as XmlSchemaSimpleType;
                        var typeName = simpleType != null ? simpleType.Name : null;
                        if (typeName == "coc_members")
                        {
                            foreach (XmlSchemaObject enumerations in ((XmlSchemaSimpleTypeRestriction)simpleType.Content).Facets)
                            {
                                if (enumerations.GetType().Name == "XmlSchemaEnumerationFacet")
                                {
                                    string val = ((XmlSchemaEnumerationFacet)enumerations).Value.Trim();
                                    if (val.Length > 0)
                                    {
                                        cocMembers.Add(val);
                                    }
                                }
                            }
                            return cocMembers;
                        }
                    }
                }
            }
            return cocMembers;
        }
    }
}
