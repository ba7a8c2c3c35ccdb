/*
 * Drives the configuration tool's format-section and enumeration pages through the Host. Host.Run
 * opens the tool and runs the steps once it shows, while Type and Row reach the format grid by
 * control name. Afterwards each test reads what was saved, either from the host's format or from
 * EDGE_Config.xml in the copied folder. Message boxes get the Host's default answer, and their
 * texts are checked in order.
 */
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Schema;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinGrid;
using SyreRa.EDGE.FormatConfig;
using Xunit;
using R = EDGE_Configuration.My.Resources;

/// <summary>Column and document-file settings of an EDD table, and dynamic enumerations.</summary>
public class FormatSectionTests
{
    /// <summary>Types a value into a cell of the format grid, as the user does.</summary>
    static void Type(Control tool, string row, string column, object value)
    {
        var grid = Host.Find<UltraGrid>(tool, "_formatUltraGrid");
        // The row is found by its "name" cell; First throws when no row has that name.
        var r = ((DataGridView)grid).Rows.Cast<DataGridViewRow>().First(x => x.Cells["name"].Value.Equals(row));
        r.Cells[column].Value = value;
    }

    static DataRow Row(Control tool, string name)
    {
        // This reads the DataTable bound to the grid, so checks also see the read-only inherited
        // columns. Select(...)[0] throws when no row matches.
        return ((DataTable)Host.Find<UltraGrid>(tool, "_formatUltraGrid").DataSource).Select("name = '" + name + "'")[0];
    }

    [Fact]
    public void InheritedValuesShowAndALookupWithoutColumnBlocksSaving()
    {
        using (var host = new Host())
        {
            host.Run(tool =>
            {
                Host.Select(tool, "FormatSections/Location_v1");
                Assert.Equal("rt_location_type", Row(tool, "loc_type")["lookup(read-only)"]);
                Assert.Equal("location_type_code", Row(tool, "loc_type")["lookupcolumn"]);
                Assert.Equal("Y", Row(tool, "edge_update_yn")["default(read-only)"]);
                // The required cell is compared as text, "True".
                Assert.Equal("True", Row(tool, "sys_loc_code")["required"].ToString());

                // Switching the lookup away and back marks it edited, and this save is refused
                // with msg_InvalidLookup for Location_v1 - loc_type.
                Type(tool, "loc_type", "lookup", "_blank");
                Type(tool, "loc_type", "lookup", "rt_location_type");
                Host.Click(tool, "_saveUltraButton");
                // Typing a filter leaves unsaved changes, so Close asks msg_SaveChanges. The tool
                // must still be open afterwards, with DialogResult None.
                Host.Find<UltraTextEditor>(tool, "ultraTextEditor3").Text = "loc_type = 'MW'";
                Host.Click(tool, "_closeUltraButton");
                Assert.Equal(DialogResult.None, tool.DialogResult);
                // With a lookup column of its own, the lookup passes the check, and the final save
                // writes both values.
                Type(tool, "loc_type", "lookupcolumn", "location_type_desc");
                Host.Click(tool, "_saveUltraButton");
            });
            // The expected messages are, in order: the refused save, the save question on Close,
            // and the lookup error once more.
            Assert.Equal(new[] { R.msg_InvalidLookup + "• Location_v1 - loc_type\n", R.msg_SaveChanges, R.msg_InvalidLookup + "• Location_v1 - loc_type\n" }, host.Messages);
            // The saved values are read from the host's format config, not from the grid.
            DataRow saved = host.Main.GetFormat().Config.Tables["Location_v1"].Select("name = 'loc_type'")[0];
            Assert.Equal("rt_location_type", saved["lookup"]);
            Assert.Equal("location_type_desc", saved["lookupcolumn"]);
        }
    }

    [Fact]
    public void InheritedValuesShowAtOnceAndDocumentFileOptionsAreSaved()
    {
        using (var host = new Host())
        {
            host.Run(tool =>
            {
                Host.Select(tool, "FormatSections/Location_v1");
                Assert.Equal("rt_location_type", Row(tool, "loc_type")["lookup(read-only)"]);
                var enabled = Host.Find<UltraCheckEditor>(tool, "ultraCheckEditor1");
                Assert.True(enabled.Enabled);
                enabled.Checked = true;
                var type = Host.Find<UltraComboEditor>(tool, "ultraComboEditor2");
                // The type list is compared sorted, so only its members count, not their order.
                Assert.Equal(new object[] { "FIELD_FORM", "PHOTO" }, type.ValueList.ValueListItems.Select(i => i.DataValue).OrderBy(v => v));
                type.Text = "PHOTO";
                Host.Find<UltraComboEditor>(tool, "ultraComboEditor4").Text = "sys_loc_code";
                Host.Find<UltraComboEditor>(tool, "ultraComboEditor1").Text = "loc_type";
                Host.Find<UltraTextEditor>(tool, "ultraTextEditor3").Text = "loc_type = 'MW'";
                var monitor = Host.Find<UltraOptionSet>(tool, "ultraOptionSet3");
                // Checking the first option sets the monitor flag that GetFormatFileMonitor
                // returns as true.
                monitor.CheckedItem = monitor.Items[0];
                Host.Click(tool, "_saveUltraButton");
            });
            // A fresh Config reads the file on disk, proving the save was written.
            var config = new Config(host.File("EDGE_Config.xml"));
            Assert.True(config.GetFormatFileEnabled("Location_v1"));
            Assert.Equal(new[] { "PHOTO", "sys_loc_code", "loc_type", "loc_type = 'MW'" }, new[] { config.GetFormatFilePlaceType("Location_v1"),
                config.GetFormatFilePlaceCode("Location_v1"), config.GetFormatFilePlaceSubCode("Location_v1"), config.GetFormatFilePlaceFilter("Location_v1") });
            Assert.True(config.GetFormatFileMonitor("Location_v1"));
        }
    }

    [Fact]
    public void DynamicEnumerationTakesItsValuesFromAReferenceTable()
    {
        using (var host = new Host())
        {
            // The filter is queued before Run; the Host's timer types it into the filter prompt
            // that the build-filter button opens.
            host.Typed.Enqueue("location_type_code <> 'SW'");
            host.Run(tool =>
            {
                Host.Select(tool, "Enum/doc_type");
                Host.Find<CheckBox>(tool, "ultraCheckEditor_dynamic").Checked = true;
                Host.Find<ComboBox>(tool, "ultraCombo_filterTable").Text = "rt_location_type";
                Host.Find<ComboBox>(tool, "ultraCombo_filterField").Text = "location_type_desc";
                Host.Find<ComboBox>(tool, "ultraCombo_filterField2").Text = "location_type_code";
                Host.Click(tool, "ultraButton_buildFilter");
                Host.Click(tool, "_saveUltraButton");
            });
            string table = "", display = "", value = "", filter = "";
            // The four strings start empty because ref arguments must be assigned. The call fills
            // them and returns true for a dynamic enumeration.
            Assert.True(host.Main.GetFormat().GetDynamicEnumParams(new XmlSchemaSimpleType { Name = "doc_type" }, ref table, ref display, ref value, ref filter));
            Assert.Equal(new[] { "rt_location_type", "location_type_desc", "location_type_code", "location_type_code <> 'SW'" }, new[] { table, display, value, filter });
        }
    }
}
