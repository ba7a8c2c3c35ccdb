using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using SyreRa.EDGE.FormatConfig;
using Xunit;
using R = EDGE_Configuration.My.Resources;

/// <summary>The sections of the tool: what is entered is saved to the format's files.</summary>
public class SectionTests
{
    static DataTable Grid(Control tool, string name) { return (DataTable)Host.Find<UltraGrid>(tool, name).DataSource; }
    Config SavedConfig(Host host) { return new Config(host.File("EDGE_Config.xml")); }

    [Fact]
    public void TabSettingsAreSavedToTheConfig()   // C2
    {
        using (var host = new Host())
        {
            host.Run(tool =>
            {
                Host.Select(tool, "Tabs");
                DataRow coc = Grid(tool, "ultraGrid1").Select("Name = 'COC_v1'")[0];
                coc["Tab Caption"] = "Chains"; coc["Form Title"] = "Chains of custody"; coc["Available"] = false; coc["Location Type"] = "MW,SB";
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
    public void EnumerationValuesAreAddedAndConvertKeyFieldsToUpperIsRefused()   // C5
    {
        using (var host = new Host())
        {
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
            string upper = enums.Substring(enums.IndexOf("\"ConvertKeyFieldsToUpper\""));
            upper = upper.Substring(0, upper.IndexOf("</xs:simpleType>"));
            Assert.Equal(2, upper.Split(new[] { "<xs:enumeration " }, System.StringSplitOptions.None).Length - 1);
        }
    }

    [Fact]
    public void CustomCaptionsAreSaved()   // C7
    {
        using (var host = new Host())
        {
            host.Run(tool =>
            {
                Host.Select(tool, "Captions");
                Grid(tool, "ultraGrid2").Select("Default = 'Location'")[0]["Custom"] = "Station";
                Host.Click(tool, "_saveUltraButton");
            });
            Assert.Equal("Station", SavedConfig(host).GetCustomCaption("Location"));
        }
    }

    [Fact]
    public void LocationLoadingIsDisabledAtOnce()   // C8
    {
        using (var host = new Host())
        {
            host.Run(tool =>
            {
                Host.Select(tool, "EdpExport");
                var box = Host.Find<CheckBox>(tool, "disableLocationsCheckBox");
                Assert.True(box.Enabled);
                box.Checked = true;
            });
            Assert.True(SavedConfig(host).EdpExport_DisableLocationLoading);
        }
    }

    [Fact]
    public void LiveDataAndUpperCaseKeysAreSwitchedOffOnOk()   // C9
    {
        using (var host = new Host())
        {
            host.Run(tool =>
            {
                Host.Find<CheckBox>(tool, "liveDataCheckBox").Checked = false;
                Host.Find<CheckBox>(tool, "upperCaseKeyValuesCheckBox").Checked = false;
            });
            Assert.Equal(new[] { R.msg_OracleWarning }, host.Messages);
            Assert.Contains("<!--DO NOT DELETE THIS LINE", File.ReadAllText(host.File("Plugins/Format.xsd")));
            Assert.Contains("msprop:UppercaseKeyValues=\"false\"", File.ReadAllText(host.File("EDGE.xsd")));
            string enums = File.ReadAllText(host.File("EDGE-enum.xml"));
            Assert.True(enums.IndexOf("value=\"N\"") < enums.IndexOf("value=\"Y\""));
            Assert.True(File.Exists(host.File("Plugins/FormatBackup.xsd")));
        }
    }

    [Fact]
    public void CloseAsksToSaveAndYesSaves()   // C10
    {
        using (var host = new Host())
        {
            host.Answers.Enqueue(DialogResult.Yes);
            Assert.True(host.Run(tool =>
            {
                Host.Select(tool, "Tabs");
                Host.Click(tool, "hideButton");
            }));
            Assert.Equal(new[] { R.msg_SaveChanges }, host.Messages);
            Assert.False(SavedConfig(host).GetTabAvaliablility("Location_v1"));
        }
    }
}
