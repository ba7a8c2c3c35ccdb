/*
 * Tests custom-form rules through the Host. They cover parsing a depth-grid section setting and
 * printing it back, how user-option settings order sample columns and drop activity sections,
 * readings of a single date, and ticking chain-of-custody groups. Tests that need the window build
 * a Host with their options, add EDD rows, show a tab form and inspect the controls it built.
 */
using System.Data;
using System.Linq;
using System.Windows.Forms;
using EDGE.CustomForms.Controls;
using EDGE.CustomForms.Forms;
using Xunit;

public class RuleTests
{
    [Fact]
    public void DepthSectionSettingsRoundTripAndShortOrNonNumericOnesAreRejected()
    {
        DepthGridControl.FormatSection section;
        // A section setting is pipe-separated: width percent, table, top and bottom depth fields,
        // display name and back color, then any number of display fields. Here 50 and -1 become
        // ints, and the last two parts form FieldsDisplay.
        Assert.True(DepthGridControl.FormatSection.Parse("50|Lithology_v1|start_depth|end_depth|Lith|-1|material_type|remark", out section));
        Assert.Equal(new object[] { 50, "Lithology_v1", "start_depth", "end_depth", "Lith", -1 }, new object[] { section.WidthPercent, section.SectionName, section.TopDepthField, section.BottomDepthField, section.SectionDisplayName, section.BackColor });
        Assert.Equal(new[] { "material_type", "remark" }, section.FieldsDisplay);
        Assert.Equal("50|Lithology_v1|start_depth|end_depth|Lith|-1|material_type|remark", section.ToString());
        // A non-numeric width makes Parse fail.
        Assert.False(DepthGridControl.FormatSection.Parse("wide|Lithology_v1|start_depth|end_depth|Lith|-1", out section));
        // With only five parts there is no back color, so Parse fails too.
        Assert.False(DepthGridControl.FormatSection.Parse("50|Lithology_v1|start_depth|end_depth|Lith", out section));
    }

    [Fact]
    public void SectionSettingsOrderColumnsByPositionAndMalformedActivitySectionsAreDropped()
    {
        // The SAMPLE option lists columns with position prefixes. The activity_form option is
        // "Flow", and the Flow section's own option is "Flow|True".
        using (var host = new Host("FieldSampleForm|SAMPLE", "01:sample_name,00:matrix_code", "ActivityForm|activity_form", "Flow", "ActivityForm|activity_form_Flow", "Flow|True"))
        {
            var samples = host.Show<FieldSampleForm>("FieldSampleForm");
            // Proxy SAMPLE0 holds matrix_code because its prefix 00 orders it before sample_name
            // at 01.
            Assert.Equal("matrix_code", ProxyControl.GetProxyControls(samples).Single(p => p.Name == "SAMPLE0").ProxySectionField);

            host.Add("Location_v1", "sys_loc_code", "MW-1");
            var activities = host.Show<ActivityForm>("ActivityForm", "MW-1");
            Assert.Single(Host.All<ActivityControl>(activities));
            // After Flow is clicked, the test expects no activity control, an enabled signature
            // and an emptied activity_form option.
            Host.Click(activities, "Flow");
            Assert.Empty(Host.All<ActivityControl>(activities));
            Assert.True(Host.All<SyreRa.EDGE.ucSignature>(activities).Single().Enabled);
            Assert.Equal("", new SyreRa.EDGE.UserOptions("ActivityForm", SyreRa.Common.CurrentUser.GetCurrentUser()).GetValue("ActivityForm|EDGE|activity_form"));
        }
    }

    [Fact]
    public void ReadingsOfOneDateShowNoPagerAndListThatDateStatusMessages()
    {
        using (var host = new Host("ActivityForm|activity_form", "Flow", "ActivityForm|activity_form_Flow", "Flow|False|False"))
        {
            host.Add("Location_v1", "sys_loc_code", "MW-1");
            // Only this Flow row at MW-1 counts. The second row has another activity type and
            // date, and its message must not appear.
            host.Add("LocationParameter_v1", "sys_loc_code", "MW-1", "activity_type", "Flow", "parameter_code", "flow_rate", "parameter_value", "4.5", "measurement_date", "2024-01-01", "status_message", "pump off");
            host.Add("LocationParameter_v1", "sys_loc_code", "MW-1", "activity_type", "Other", "parameter_code", "flow_rate", "measurement_date", "2024-02-01", "status_message", "not shown");
            var form = host.Show<ActivityForm>("ActivityForm", "MW-1");
            // With readings on one date only, the navigation pager is hidden.
            Assert.False(Host.All<NavigationControl>(form).First().Visible);
            Assert.Equal("pump off", Host.All<RichTextBox>(form).Single().Text.Trim());
        }
    }

    [Fact]
    public void CocSelectionTicksStoredGroupsAddsUnknownOnesAndUntickingClearsTheBottles()
    {
        using (var host = new Host())
        {
            // One COC, C-1, stores groups METALS and PCB for sample S1, and one METALS bottle row
            // points at C-1.
            host.Add("COC_v1", "chain_of_custody", "C-1", "lab_code", "LAB1");
            host.Add("SampleCOCSPM_v1", "chain_of_custody", "C-1", "sys_sample_code", "S1", "method_analyte_group_code", "METALS");
            host.Add("SampleCOCSPM_v1", "chain_of_custody", "C-1", "sys_sample_code", "S1", "method_analyte_group_code", "PCB");
            var bottle = host.Add("ContractMagSPM_Bottles", "sys_sample_code", "S1", "method_analyte_group_code", "METALS", "chain_of_custody", "C-1");
            var selector = new COCSelector();
            // The selector is placed on the current tab page so it is inside the shown window
            // before SetUp and DisplayData run.
            host.Main.Tabs.SelectedTab.Controls.Add(selector);
            selector.SetUp(host.Main.Format);
            selector.DisplayData("C-1", "MW-1", "S1");
            var boxes = Host.All<CheckBox>(selector).ToDictionary(c => c.Text, c => c.Checked);
            // Stored groups are ticked. PCB comes last, after the other listed groups.
            Assert.Equal(new[] { "Lead", "Benzene", "METALS", "VOC", "PCB" }, boxes.Keys);
            Assert.Equal(new[] { false, false, true, false, true }, boxes.Values);

            // Unticking METALS deletes its SampleCOCSPM row and sets the bottle's chain_of_custody
            // to DBNull.
            Host.All<CheckBox>(selector).First(c => c.Text == "METALS").Checked = false;
            Assert.Empty(host.Table("SampleCOCSPM_v1").Select("method_analyte_group_code = 'METALS'"));
            Assert.Equal(System.DBNull.Value, bottle["chain_of_custody"]);
        }
    }
}
