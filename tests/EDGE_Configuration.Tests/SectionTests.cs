/*
 * Drives each section of the tool through a Host fixture and checks what reaches the format's
 * files: tab settings and custom captions in the config, enumeration values and types in the
 * enumeration schema, the location-loading switch, and switches that rewrite schema files when the
 * tool closes. Controls are found by name; grids are edited through their bound DataTables. Queued
 * text in Typed and queued dialog answers in Answers are consumed in order during a run. Results
 * are read from disk after the run ends.
 */
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinListView;
using SyreRa.EDGE.FormatConfig;
using Xunit;
using R = EDGE_Configuration.My.Resources;

/// <summary>The sections of the tool: what is entered is saved to the format's files.</summary>
public class SectionTests
{
    /// <summary>
    /// Returns the DataTable behind a named UltraGrid, so tests edit data rows rather than grid
    /// cells.
    /// </summary>
    static DataTable Grid(Control tool, string name) { return (DataTable)Host.Find<UltraGrid>(tool, name).DataSource; }
    /// <summary>
    /// Reads a fresh Config from the saved file, so assertions see what reached disk and not the
    /// state in memory.
    /// </summary>
    Config SavedConfig(Host host) { return new Config(host.File("EDGE_Config.xml")); }

    [Fact]
    public void TabSettingsAreSavedToTheConfig()   // saved in three sessions: the format reopens on each save
    {
        using (var host = new Host())
        {
            foreach (var cells in new[] { new object[] { "Tab Caption", "Chains", "Form Title", "Chains of custody" }, new object[] { "Available", false }, new object[] { "Location Type", "MW,SB" } })
                host.Run(tool =>
                {
                    Host.Select(tool, "Tabs");
                    DataRow coc = Grid(tool, "ultraGrid1").Select("Name = 'COC_v1'")[0];
                    // Steps by two: cells[i] is a column name and cells[i + 1] its value.
                    for (int i = 0; i < cells.Length; i += 2) coc[(string)cells[i]] = cells[i + 1];
                    Host.Click(tool, "_saveUltraButton");
                });
            var config = SavedConfig(host);
            Assert.Equal("Chains", config.GetTabCaption("COC_v1"));
            Assert.Equal("Chains of custody", config.GetFormTitleCaption("COC_v1"));
            Assert.False(config.GetTabAvaliablility("COC_v1"));
            Assert.Equal("MW,SB", config.GetTabHoleTypes("COC_v1"));
        }
    }

    [Fact]
    public void EnumerationValuesAreAddedAndConvertKeyFieldsToUpperIsRefused()
    {
        using (var host = new Host())
        {
            // Only one text is queued, so only the add on coc_groups takes a value; the add on
            // ConvertKeyFieldsToUpper is refused with a message.
            host.Typed.Enqueue("SVOC");
            host.Run(tool =>
            {
                Host.Select(tool, "Enum/coc_groups");
                Host.Click(tool, "_addEnumUltraButton");
                Host.Select(tool, "Enum/ConvertKeyFieldsToUpper");
                Host.Click(tool, "_addEnumUltraButton");
                Host.Click(tool, "_saveUltraButton");
            });
            Assert.Equal(new[] { R.msg_KeyFieldsUpperCannotBeEdited }, host.Messages);
            string enums = File.ReadAllText(host.File("EDGE-enum.xml"));
            Assert.Contains("\"SVOC\"", enums);
            // Cuts out the ConvertKeyFieldsToUpper type up to its closing tag.
            string upper = enums.Substring(enums.IndexOf("\"ConvertKeyFieldsToUpper\""));
            upper = upper.Substring(0, upper.IndexOf("</xs:simpleType>"));
            // Splitting on the enumeration tag gives one more piece than there are tags, so 2
            // means the type still holds only its two values.
            Assert.Equal(2, upper.Split(new[] { "<xs:enumeration " }, System.StringSplitOptions.None).Length - 1);
        }
    }

    /// <summary>
    /// Clears the selection first so that only the picked value is selected.
    /// </summary>
    static void Pick(Control tool, string value)
    {
        var list = Host.Find<UltraListView>(tool, "_enumUltraListView");
        list.SelectedItems.Clear();
        list.SelectedItems.Add(list.Items.First(i => i.Value.Equals(value)));
    }

    [Fact]
    public void EnumerationValuesAreEditedMovedDeletedAndSeparated()
    {
        using (var host = new Host())
        {
            // SVOC is used by the add; VOC, typed at the first edit, already exists and is
            // refused; PCB, typed at the second edit, replaces SVOC.
            foreach (string typed in new[] { "SVOC", "VOC", "PCB" }) host.Typed.Enqueue(typed);
            host.Run(tool =>
            {
                Host.Select(tool, "Enum/coc_groups");
                Host.Click(tool, "_addEnumUltraButton");
                Pick(tool, "SVOC");
                Host.Click(tool, "_editEnumUltraButton");
                Host.Click(tool, "_editEnumUltraButton");
                Host.Click(tool, "ultraButton2");
                Pick(tool, "METALS");
                Host.Click(tool, "ultraButton1");
                Pick(tool, "VOC");
                Host.Click(tool, "_deleteEnumUltraButton");
                Host.Find<CheckBox>(tool, "_separatorUltraCheckEditor").Checked = true;
                Host.Find<TextBox>(tool, "_separatorUltraTextEditor").Text = ";";
                Host.Click(tool, "_saveUltraButton");
            });
            // The refused edit and the delete confirmation give these two messages in this order.
            Assert.Equal(new[] { R.msg_EnumValueExist, R.msg_AreYouSure }, host.Messages);
            string enums = File.ReadAllText(host.File("EDGE-enum.xml"));
            string groups = enums.Substring(enums.IndexOf("\"coc_groups\""));
            groups = groups.Substring(0, groups.IndexOf("</xs:simpleType>"));
            // Either attribute order is accepted, as long as the separator sits on the PCB
            // element.
            Assert.Matches("<xs:enumeration [^>]*value=\"PCB\"[^>]*separator=\";\"|<xs:enumeration [^>]*separator=\";\"[^>]*value=\"PCB\"", groups);
            // After the moves and the delete of VOC, only PCB and METALS are left, in that order.
            Assert.Equal(new[] { "PCB", "METALS" }, System.Text.RegularExpressions.Regex.Matches(groups, "value=\"([^\"]*)\"").Cast<System.Text.RegularExpressions.Match>().Select(m => m.Groups[1].Value));
        }
    }

    [Fact]
    public void NewEnumerationTypesAreAddedAndBadOrDuplicateNamesRefused()
    {
        using (var host = new Host())
        {
            // Six texts are queued for three clicks of newButton; xml_types is refused for its xml
            // prefix and the second well_types for being a duplicate.
            foreach (string typed in new[] { "xml_types", "", "well_types", "", "well_types", "10" }) host.Typed.Enqueue(typed);
            host.Run(tool =>
            {
                Host.Select(tool, "Enum/coc_groups");
                for (int i = 0; i < 3; i++) Host.Click(tool, "newButton");
                Host.Click(tool, "_saveUltraButton");
            });
            Assert.Equal(new[] { R.msg_EnumCannotStartWithXml, R.msg_EnumExist }, host.Messages);
            string enums = File.ReadAllText(host.File("EDGE-enum.xml"));
            Assert.DoesNotContain("xml_types", enums);
            Assert.Single(System.Text.RegularExpressions.Regex.Matches(enums, "name=\"well_types\"").Cast<object>());
            // The new type has no annotation and uses maxLength 64, not the 20 of the existing
            // types.
            Assert.Matches("name=\"well_types\">\\s*<xs:restriction base=\"xs:string\">\\s*<xs:maxLength value=\"64\" />", enums);
        }
    }

    [Fact]
    public void CustomCaptionsAreSaved()
    {
        using (var host = new Host())
        {
            host.Run(tool =>
            {
                Host.Select(tool, "Captions");
                // Sets the custom caption of the row whose default caption is Location.
                Grid(tool, "ultraGrid2").Select("Default = 'Location'")[0]["Custom"] = "Station";
                Host.Click(tool, "_saveUltraButton");
            });
            Assert.Equal("Station", SavedConfig(host).GetCustomCaption("Location"));
        }
    }

    [Fact]
    public void LocationLoadingIsDisabledAtOnce()
    {
        using (var host = new Host())
        {
            host.Run(tool =>
            {
                Host.Select(tool, "EdpExport");
                var box = Host.Find<CheckBox>(tool, "disableLocationsCheckBox");
                // The checkbox must be enabled in this section before it can be checked.
                Assert.True(box.Enabled);
                box.Checked = true;
            });
            // No save button is clicked, so the checkbox alone writes the setting to the config.
            Assert.True(SavedConfig(host).EdpExport_DisableLocationLoading);
        }
    }

    [Fact]
    public void LiveDataAndUpperCaseKeysAreSwitchedOffOnOk()
    {
        using (var host = new Host())
        {
            host.Run(tool =>
            {
                Host.Find<CheckBox>(tool, "liveDataCheckBox").Checked = false;
                Host.Find<CheckBox>(tool, "upperCaseKeyValuesCheckBox").Checked = false;
            });
            // Switching off live data records the Oracle warning once, and nothing else.
            Assert.Equal(new[] { R.msg_OracleWarning }, host.Messages);
            Assert.Contains("<!--DO NOT DELETE THIS LINE", File.ReadAllText(host.File("Plugins/Format.xsd")));
            Assert.Contains("msprop:UppercaseKeyValues=\"false\"", File.ReadAllText(host.File("EDGE.xsd")));
            string enums = File.ReadAllText(host.File("EDGE-enum.xml"));
            // In the enumeration file, N now comes before Y.
            Assert.True(enums.IndexOf("value=\"N\"") < enums.IndexOf("value=\"Y\""));
            // Rewriting Format.xsd leaves a FormatBackup.xsd beside it.
            Assert.True(File.Exists(host.File("Plugins/FormatBackup.xsd")));
        }
    }

    [Fact]
    public void CloseAsksToSaveAndYesSaves()
    {
        using (var host = new Host())
        {
            // The queued Yes answers the save prompt shown when the tool closes with changes
            // pending.
            host.Answers.Enqueue(DialogResult.Yes);
            Assert.True(host.Run(tool =>
            {
                Host.Select(tool, "Tabs");
                Host.Click(tool, "hideButton");
            }));
            Assert.Equal(new[] { R.msg_SaveChanges }, host.Messages);
            // The hide takes effect only because Yes saved it on close.
            Assert.False(SavedConfig(host).GetTabAvaliablility("Location_v1"));
        }
    }
}
