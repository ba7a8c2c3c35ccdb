// Stand-in for the host's EDP helpers: remaps, unrelated-row clean-up, value lists of enumerations.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml.Schema;
using Infragistics.Win;
using SyreRa.EDP;
namespace SyreRa.EDGE.Helpers
{
    public static class EdpHelper
    {
        /// <summary>The internal value of a remap (reference table rt_remap_detail: remap_code, external_field, external_value, internal_value), else the value.</summary>
        public static string GetRemapInternal(string remapCode, string externalField, string value, EddPackage rvf)
        {
            DataTable t = rvf == null ? null : rvf.Tables["rt_remap_detail"];
            if (t == null) return value;
            var r = t.Select().Where(x => Convert.ToString(x["remap_code"]) == remapCode && Convert.ToString(x["external_field"]) == externalField && Convert.ToString(x["external_value"]) == value).ToList();
            return r.Count == 1 && !string.IsNullOrEmpty(Convert.ToString(r[0]["internal_value"])) ? Convert.ToString(r[0]["internal_value"]).Trim() : value;
        }
        /// <summary>Deletes rows of task-less tables whose location no kept task row uses.</summary>
        public static void DeleteUnrelatedNonTaskRows(EddFormatDefinition edd, FormatInfoEQEDD fi)
        {
            string task = fi.GetTaskCodeKey(), loc = fi.GetLocationColKey();
            var used = new HashSet<string>();
            foreach (DataTable t in edd.Tables)
                if (t.Columns.Contains(task) && t.Columns.Contains(loc))
                    foreach (DataRow r in t.Select()) used.Add(Convert.ToString(r[loc]));
            foreach (DataTable t in edd.Tables)
                if (!t.Columns.Contains(task) && t.Columns.Contains(loc) && t.TableName != fi.GetLocationTableKey())
                    foreach (DataRow r in t.Select().Where(r => !edd.IsCommentRow(r) && !used.Contains(Convert.ToString(r[loc])))) r.Delete();
        }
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
