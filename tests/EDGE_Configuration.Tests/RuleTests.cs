/*
 * Tests three rules through a Host fixture: importing an older enumeration schema over the current
 * one, replacing the config with an older config that must be upgraded, and editing the lookup
 * cell of a format field. The static helpers write schema text with named simple types and read
 * the enumeration values of one type back in document order, so tests can build their input files
 * and compare results as string arrays. Each test disposes its host through a using block.
 */
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using Infragistics.Win.UltraWinGrid;
using Xunit;

/// <summary>The rules the jobs rest on: merging enumerations, upgrading an old config, validating lookups.</summary>
public class RuleTests
{
    /// <summary>
    /// Returns the enumeration values of the named simple type in document order, or an empty array
    /// when no such type exists.
    /// </summary>
    static string[] Values(string file, string type)
    {
        var doc = new XmlDocument();
        doc.Load(file);
        var ns = new XmlNamespaceManager(doc.NameTable);
        // XPath cannot match namespaced schema elements without a prefix, so xs is bound to the
        // XML Schema namespace for the query.
        ns.AddNamespace("xs", "http://www.w3.org/2001/XMLSchema");
        return doc.SelectNodes("//xs:simpleType[@name='" + type + "']//xs:enumeration/@value", ns).Cast<XmlNode>().Select(n => n.Value).ToArray();
    }

    /// <summary>
    /// Builds one simple type as schema text: an annotation only when source is not null, a string
    /// restriction with maxLength 20, then one enumeration per value in the given order; for
    /// example, Type("t", null, "A") yields a single enumeration A and no annotation.
    /// </summary>
    static string Type(string name, string source, params string[] values)
    {
        return "  <xs:simpleType name=\"" + name + "\">\n" + (source == null ? "" : "    <xs:annotation>\n      <xs:documentation source=\"" + source + "\">settings</xs:documentation>\n    </xs:annotation>\n")
            + "    <xs:restriction base=\"xs:string\">\n      <xs:maxLength value=\"20\" />\n"
            + string.Concat(values.Select(v => "      <xs:enumeration value=\"" + v + "\" />\n")) + "    </xs:restriction>\n  </xs:simpleType>\n";
    }

    /// <summary>
    /// Wraps the joined types in an XML declaration and a schema root element.
    /// </summary>
    static string Schema(string types) { return "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n<xs:schema xmlns:xs=\"http://www.w3.org/2001/XMLSchema\">\n" + types + "</xs:schema>\n"; }

    [Fact]
    public void EnumerationMergeUnitesSettingsAndReplacesTheRest()
    {
        using (var host = new Host())
        {
            // The current file holds a plain type, a type marked by the "EDGE Settings" source,
            // and ConvertKeyFieldsToUpper.
            File.WriteAllText(host.File("EDGE-enum.xml"), Schema(Type("coc_groups", null, "METALS", "VOC") + Type("dip_or_elevation", "EDGE Settings", "dip", "elevation")
                + Type("ConvertKeyFieldsToUpper", null, "Y", "N")));
            host.Typed.Enqueue(host.Old("EDGE-enum.xml", Schema(Type("coc_groups", null, "PCB") + Type("dip_or_elevation", "EDGE Settings", "DIP", "depth") + Type("old_only", null, "A"))));
            host.Run(tool => Host.Click(tool, "importButton"));
            // A type without the settings source takes the old values whole, so METALS and VOC are
            // dropped.
            Assert.Equal(new[] { "PCB" }, Values(host.File("EDGE-enum.xml"), "coc_groups"));
            // The settings type is united: the old order DIP, depth is kept, DIP is matched to the
            // current dip and keeps the current casing, and elevation, found only in the current
            // file, comes last.
            Assert.Equal(new[] { "dip", "depth", "elevation" }, Values(host.File("EDGE-enum.xml"), "dip_or_elevation"));
            // A type found only in the old file is added.
            Assert.Equal(new[] { "A" }, Values(host.File("EDGE-enum.xml"), "old_only"));
            // A type missing from the old file keeps its current values.
            Assert.Equal(new[] { "Y", "N" }, Values(host.File("EDGE-enum.xml"), "ConvertKeyFieldsToUpper"));
        }
    }

    [Fact]
    public void ConfigUpgradeRenamesTabsOnlyBelowVersion64()
    {
        using (var host = new Host())
        {
            // The old config has no version attribute and a single tab named Activities.
            host.Typed.Enqueue(host.Old("EDGE_Config.xml", "<Config><ITab><name>Activities</name><caption>Activities</caption></ITab></Config>"));
            host.Run(tool => Host.Click(tool, "configReplace"));
            var doc = new XmlDocument();
            doc.Load(host.File("EDGE_Config.xml"));
            var names = doc.SelectNodes("//ITab/name").Cast<XmlNode>().Select(n => n.InnerText).ToList();
            // The one Activities tab is replaced by these five tabs in this order.
            Assert.Equal(new[] { "TabInspection", "TabFieldSamples", "TabWellConstruction", "TabActivitySPM_WaterLevel", "TabActivitySPM_Purge" }, names);
            Assert.Equal("Well Installation", host.Main.GetFormat().Config.GetTabCaption("TabWellConstruction"));
        }
        var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
        // Under de-DE, a culture-sensitive parse of "6.4" would not read as six point four, so
        // this run checks that the version comparison still treats 6.4 as 6.4.
        System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");   // a comma decimal separator
        using (var host = new Host())
        {
            host.Typed.Enqueue(host.Old("EDGE_Config.xml", "<Config version=\"6.4\"><ITab><name>Activities</name></ITab></Config>"));
            // The finally block restores the culture even if Run throws; only the run itself uses
            // de-DE, not the assertions.
            try { host.Run(tool => Host.Click(tool, "configReplace")); }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
            var doc = new XmlDocument();
            doc.Load(host.File("EDGE_Config.xml"));
            // A 6.4 config is raised to version 6.6 and its tab keeps its old name.
            Assert.Equal("6.6", doc.DocumentElement.GetAttribute("version"));
            Assert.Equal(new[] { "Activities" }, doc.SelectNodes("//ITab/name").Cast<XmlNode>().Select(n => n.InnerText));
        }
    }

    [Fact]
    public void LookupDefaultRestoresTheEddLookupAndBlankClearsItsColumns()
    {
        using (var host = new Host())
        {
            host.Run(tool =>
            {
                Host.Select(tool, "FormatSections/Location_v1");
                var grid = (DataGridView)Host.Find<UltraGrid>(tool, "_formatUltraGrid");
                var row = grid.Rows.Cast<DataGridViewRow>().First(r => r.Cells["name"].Value.Equals("loc_type"));
                DataRow data = ((DataRowView)row.DataBoundItem).Row;
                // Setting the lookup to _blank leaves lookupcolumn null in the bound row.
                row.Cells["lookup"].Value = "_blank";
                Assert.True(data.IsNull("lookupcolumn"));
                // Setting (default) fills both lookup and lookupcolumn with the EDD's own lookup
                // for loc_type.
                row.Cells["lookup"].Value = "(default)";
                Assert.Equal(new object[] { "rt_location_type", "location_type_code" }, new[] { data["lookup"], data["lookupcolumn"] });
            });
        }
    }
}
