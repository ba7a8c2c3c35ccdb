/*
 * Drives the custom forms end to end through a Host fixture. Each test seeds EDD tables with
 * host.Add, opens a form with host.Show and acts through Host.Click and control properties, then
 * checks both the bound tables and the controls. Dialog answers are registered with Host.OnDialog
 * before the click or call that opens the dialog, so they are in place when it appears. Some
 * strings given to the Host constructor reappear in later asserts, so the two must change
 * together. Each Host is disposed by its using block when the test ends.
 */
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using EDGE.CustomForms.Controls;
using EDGE.CustomForms.Forms;
using Xunit;

public class FormJobTests
{
    [Fact]
    public void ActivityFormPagesReadingsByDateMakesNewOnesAndPushesMeasuredBy()
    {
        using (var host = new Host("ActivityForm|activity_form", "Flow", "ActivityForm|activity_form_Flow", "Flow|False|False"))
        {
            host.Add("Location_v1", "sys_loc_code", "MW-1");
            host.Add("LocationParameter_v1", "sys_loc_code", "MW-1", "activity_type", "Flow", "parameter_code", "flow_rate", "parameter_value", "4.5", "measurement_date", "2024-01-01");
            host.Add("LocationParameter_v1", "sys_loc_code", "MW-1", "activity_type", "Flow", "parameter_code", "flow_rate", "parameter_value", "5.5", "measurement_date", "2024-02-01");
            var form = host.Show<ActivityForm>("ActivityForm", "MW-1");
            var rate = ProxyControl.GetProxyControls(form).First(p => "flow_rate".Equals(p.Tag));
            // 5.5 is the reading dated 2024-02-01, the later of the two seeded for MW-1, so the
            // form is expected to open on the latest date.
            Assert.Equal("5.5", rate.ProxyFormControl.Text);
            Assert.True(Host.All<NavigationControl>(form).First().Visible);

            // After paging forward and then back, the form is expected to show the 2024-01-01
            // reading, 4.5.
            Host.Click(form, "(1)>");
            Host.Click(form, "<(1)");
            Assert.Equal("4.5", rate.ProxyFormControl.Text);

            // No flow_state row was seeded, so Single also fails if New adds more than one row;
            // the row must carry the shown location, MW-1.
            Host.Click(form, "New");
            var rows = host.Table("LocationParameter_v1").Select("parameter_code = 'flow_state'");
            Assert.Single(rows);
            Assert.Equal("MW-1", rows[0]["sys_loc_code"]);

            // Typing into measured_by must write straight through to the row found above, which is
            // why that row is checked after the typing.
            var measuredBy = ProxyControl.GetProxyControls(form).First(p => p.ProxySectionField == "measured_by");
            measuredBy.ProxyFormControl.Text = "JS";
            Assert.Equal("JS", rows[0]["measured_by"]);

            // The section selector is answered before Flow is clicked. Ticking Complex layout with
            // OK must turn the stored Flow option from the Flow|False|False given to Host into
            // Flow|True|False.
            Host.OnDialog<ActivitySectionSelector>(d => Host.All<CheckBox>(d).First(c => c.Text == "Complex layout").Checked = true, DialogResult.OK);
            Host.Click(form, "Flow");
            Assert.Equal("Flow|True|False", new SyreRa.EDGE.UserOptions("ActivityForm", SyreRa.Common.CurrentUser.GetCurrentUser()).GetValue("ActivityForm|EDGE|activity_form_Flow"));
        }
    }

    [Fact]
    public void DepthFormDrawsIntervalsAddsEditsDeletesThemAndMakesSectionRecords()
    {
        using (var host = new Host("DepthForm|DATA_SECTION", "WaterLevel_Purge", "DepthForm|DATA_SECTION_WaterLevel_Purge", "Water level|water_level_depth", "DepthForm|DEPTH_SECTION", ""))
        {
            host.Add("Location_v1", "sys_loc_code", "MW-1");
            host.Add("Lithology_v1", "sys_loc_code", "MW-1", "start_depth", 0m, "end_depth", 2m, "material_type", "sand");
            var form = host.Show<DepthForm>("DepthForm", "MW-1");
            // The dialog's combo boxes are filled in order with Lithology_v1, start_depth and
            // end_depth, and material_type is checked. The new column must then draw one label for
            // the seeded 0 to 2 interval that shows its material.
            Host.OnDialog<DepthSectionSelector>(d =>
            {
                var combos = Host.All<ComboBox>(d).ToList();
                combos[0].SelectedItem = "Lithology_v1"; combos[1].SelectedItem = "start_depth"; combos[2].SelectedItem = "end_depth";
                var fields = Host.All<CheckedListBox>(d).Single();
                fields.SetItemChecked(fields.Items.IndexOf("material_type"), true);
            }, DialogResult.OK);
            Host.Click(form, "New Depth Column");
            var label = Host.All<DepthGridControl.SectionLabel>(form).Single();
            Assert.Contains("material_type: sand", label.Text);

            // DataInput gets 2 and 6 in its first two fields. The end_depth is compared with the
            // string "6", so it is expected as text; the column must then show two labels.
            Host.OnDialog<DataInput>(d => { ProxyControl.GetProxyControls(d)[0].ProxyFormControl.Text = "2"; ProxyControl.GetProxyControls(d)[1].ProxyFormControl.Text = "6"; }, DialogResult.OK);
            Host.All<Infragistics.Win.Misc.UltraButton>(form).First(b => b.Text == "New").PerformClick();
            Assert.Equal("6", host.Table("Lithology_v1").Select("end_depth = 6").Single()["end_depth"]);
            Assert.Equal(2, Host.All<DepthGridControl.SectionLabel>(form).Count());

            // Cancelling DataInput after clicking the sand label is expected to remove that
            // interval. Control.OnClick is protected, so reflection raises the label's Click.
            Host.OnDialog<DataInput>(d => { }, DialogResult.Cancel);
            typeof(Control).GetMethod("OnClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                .Invoke(Host.All<DepthGridControl.SectionLabel>(form).First(l => l.Text.Contains("sand")), new object[] { EventArgs.Empty });
            Assert.Empty(host.Table("Lithology_v1").Select("material_type = 'sand'"));

            // New must make exactly one WaterLevel_Purge row for MW-1. The one image to print for
            // the location row is expected to carry the tag MW-1.jpg.
            Host.Click(form, "New");
            Assert.Equal("MW-1", host.Table("WaterLevel_Purge").Rows.Cast<DataRow>().Single()["sys_loc_code"]);
            Assert.Equal("MW-1.jpg", ((DepthForm)form).GetImagesToPrint(host.Table("Location_v1").Rows[0]).Single().Tag);
        }
    }

    [Fact]
    public void FieldResultsSummaryShowsAllResultsAndItsHeaderFollowsTheSelection()
    {
        using (var host = new Host())
        {
            host.Add("FieldSample_v1", "sys_sample_code", "S1", "sample_name", "first");
            host.Add("FieldSample_v1", "sys_sample_code", "S2", "sample_name", "second");
            host.Add("FieldResults_v1", "sys_sample_code", "S1", "cas_rn", "PH", "result_value", "7");
            host.Add("FieldResults_v1", "sys_sample_code", "S2", "cas_rn", "PH", "result_value", "8");
            var form = host.Show<FieldResultsSummary>("FieldResultsSummary");
            var grid = Host.All<DataGridView>(form).Single();
            var header = Host.All<DefaultHeader>(form).Single();
            // Both seeded results are listed. The header is expected to show the second sample at
            // first and to follow the selection when row 0 is selected.
            Assert.Equal(2, grid.RowCount);
            Assert.Contains("second", header.Controls[0].Text);

            grid.Rows[0].Selected = true;
            Assert.Contains("first", header.Controls[0].Text);
        }
    }

    [Theory]
    [InlineData(false)]
    [InlineData(true)] // the format opened again while the host window is hidden
    public void FieldSampleFormShowsTheLocationSampleMakesANewOneAndKeepsChosenColumns(bool openedHidden)
    {
        using (var host = new Host("FieldSampleForm|SAMPLE", "00:sample_name", "FieldSampleForm|CLIMATE_CONDITIONS", "00:air_temp", "FieldSampleForm2|SAMPLE", ""))
        {
            // With openedHidden, the format folder is opened again while the main window is
            // hidden. All later steps must then behave as if it had not been reopened.
            if (openedHidden) { host.Main.Hide(); host.Main.OpenFormat(host.Main.FormatFolder); host.Main.Show(); }
            host.Add("Location_v1", "sys_loc_code", "MW-1");
            host.Add("FieldSample_v1", "sys_sample_code", "S1", "sys_loc_code", "MW-1", "sample_name", "first", "air_temp", 12m);
            var form = host.Show<FieldSampleForm>("FieldSampleForm", "MW-1");
            Assert.Equal("first", ProxyControl.GetProxyControls(form).Single(p => p.ProxySectionField == "sample_name").ProxyFormControl.Text);
            // FieldSampleForm2's SAMPLE setting is given to Host as empty, so that form must show
            // no sample_name field. FieldSampleForm is shown again so that the later steps act on
            // it.
            Assert.Empty(ProxyControl.GetProxyControls(host.Show<FieldSampleForm>("FieldSampleForm2", "MW-1")).Where(p => p.ProxySectionField == "sample_name"));
            form = host.Show<FieldSampleForm>("FieldSampleForm", "MW-1");

            // The dialog matched by "New Sample?" is answered Yes. The added second row must take
            // MW-1 and the seeded air_temp, which was given as 12m but is compared as the text
            // "12".
            Host.OnDialog<Form>(d => { }, DialogResult.Yes, "New Sample?");
            Host.Click(form, "New");
            var added = host.Table("FieldSample_v1").Rows[1];
            Assert.Equal("MW-1", added["sys_loc_code"]);
            Assert.Equal("12", added["air_temp"]);

            // The second item is ticked in the Columns dialog. Climate Conditions must then hold
            // an air_temp field and two FieldSample_v1 fields whose grandparent control's text
            // starts with Climate.
            Host.OnDialog<Form>(d => Host.All<CheckedListBox>(d).Single().SetItemChecked(1, true), DialogResult.OK, "Columns");
            Host.Click(form, "Climate Conditions");
            Assert.Contains(ProxyControl.GetProxyControls(form), p => p.ProxySectionField == "air_temp");
            Assert.Equal(2, ProxyControl.GetProxyControls(form).Count(p => p.ProxySectionName == "FieldSample_v1" && p.Parent.Parent.Text.StartsWith("Climate")));
        }
    }

    [Fact]
    public void FieldSampleFormEntersResultsShowsAnalyteMenusAndLocksTheChoice()
    {
        using (var host = new Host())
        {
            host.Add("Location_v1", "sys_loc_code", "MW-1");
            host.Add("FieldSample_v1", "sys_sample_code", "S1", "sys_loc_code", "MW-1", "matrix_code", "WG");
            // The seeded result belongs to S2, not to MW-1's sample S1, so the result grid must
            // start empty.
            host.Add("FieldResults_v1", "sys_sample_code", "S2", "cas_rn", "PH");
            var form = host.Show<FieldSampleForm>("FieldSampleForm", "MW-1");
            var grid = Host.All<Infragistics.Win.UltraWinGrid.UltraGrid>(form).First(g => g.Name == "_resultUltraGrid");
            Assert.Equal(0, grid.Rows.Count);

            Host.Click(form, "New Reading");
            // New Reading must copy S1's matrix_code, WG, into the new result's
            // sample_matrix_code, and the grid must show that one row.
            Assert.Equal("WG", host.Table("FieldResults_v1").Select("sys_sample_code = 'S1'").Single()["sample_matrix_code"]);
            Assert.Equal(1, grid.Rows.Count);

            // Finds an analyte menu item by name: the toolbar's Individual drop-down, then its
            // single submenu, then the item with that text.
            Func<string, ToolStripMenuItem> analyte = name => Host.All<ToolStrip>(form).SelectMany(t => t.Items.OfType<ToolStripDropDownItem>()).First(i => i.Text == "Individual")
                .DropDownItems.OfType<ToolStripMenuItem>().Single().DropDownItems.OfType<ToolStripMenuItem>().First(i => i.Text == name);
            // After Hide All Members, clicking pH must check only pH, leaving Color unchecked.
            Host.Click(form, "Hide All Members");
            Assert.False(analyte("pH").Checked);
            Host.Click(form, "pH");
            Assert.True(analyte("pH").Checked);
            Assert.False(analyte("Color").Checked);
            Host.Click(form, "Lock");
            SyreRa.EDGE.Forms.ITabForm tab = form;
            // Locking must store FIELD,PH under lock.list for this tab. GetValueForFormatTab takes
            // the tab by ref, so it is passed through a local ITabForm.
            Assert.Equal("FIELD,PH", host.Main.GetValueForFormatTab(ref tab, "lock.list", null));
        }
    }

    [Fact]
    public void FieldSampleFormMakesACocTicksItsGroupsAndMakesWaterLevelRowsOnTyping()
    {
        using (var host = new Host("FieldSampleForm|WATER_LEVEL", "00:water_level_depth"))
        {
            host.Add("Location_v1", "sys_loc_code", "MW-1");
            host.Add("FieldSample_v1", "sys_sample_code", "S1", "sys_loc_code", "MW-1");
            var bottle = host.Add("ContractMagSPM_Bottles", "sys_sample_code", "S1", "method_analyte_group_code", "METALS", "container_type", "1L poly");
            var form = host.Show<FieldSampleForm>("FieldSampleForm", "MW-1");

            string proposed = null; // the id the dialog proposes from the format's template {LOC}-{LAB}-{DATETIME}
            Host.OnDialog<SyreRa.EDGE.Extra.COC.FormCocNewId>(d => { var boxes = d.Controls.OfType<TextBox>().ToList(); boxes[0].Text = "LAB1"; proposed = boxes[1].Text; boxes[1].Text = "C-1"; }, DialogResult.OK);
            Host.Click(form, "New", 1);
            // The proposed id is read from the second box before the test replaces it with C-1. It
            // must be the location, the typed lab and today's date as yyyyMMdd, joined by dashes.
            Assert.Equal("MW-1-LAB1-" + DateTime.Now.ToString("yyyyMMdd"), proposed);

            // The new COC row C-1 must carry lab LAB1, and the form's lab editor must show it.
            Assert.Equal("LAB1", host.Table("COC_v1").Select("chain_of_custody = 'C-1'").Single()["lab_code"]);
            var lab = Host.All<Infragistics.Win.UltraWinEditors.UltraTextEditor>(form).First(t => t.Name == "_labUltraTextEditor");
            Assert.Equal("LAB1", lab.Text);

            // Ticking METALS must add one SampleCOCSPM_v1 row linking C-1, S1 and METALS, set C-1
            // on the seeded METALS bottle, and list one container row.
            Host.All<CheckBox>(Host.All<COCSelector>(form).Single()).First(c => c.Text == "METALS").Checked = true;
            Assert.Single(host.Table("SampleCOCSPM_v1").Select("chain_of_custody = 'C-1' and sys_sample_code = 'S1' and method_analyte_group_code = 'METALS'"));
            Assert.Equal("C-1", bottle["chain_of_custody"]);
            Assert.Equal(1, Host.All<DataGridView>(Host.All<SyreRa.EDGE.Extra.COC.COCContainerControl>(form).Single()).Single().RowCount);

            // Typing 3.2 must make one WaterLevel_Purge row for MW-1 and S1. Its depth is compared
            // as the decimal 3.2m, unlike the text values in other tests.
            ProxyControl.GetProxyControls(form).Single(p => p.ProxySectionField == "water_level_depth").ProxyFormControl.Text = "3.2";
            var level = host.Table("WaterLevel_Purge").Rows.Cast<DataRow>().Single();
            Assert.Equal(new object[] { "MW-1", "S1", 3.2m }, new[] { level["sys_loc_code"], level["sys_sample_code"], level["water_level_depth"] });
            // Clearing the location selection must blank the lab editor.
            host.Main.LocationChooser.ClearSelected();
            Assert.Equal("", lab.Text);
        }
    }

    [Fact]
    public void FieldSampleFormCountsRowsShowsAlertsAndTakesASnapshotPerSample()
    {
        using (var host = new Host())
        {
            host.Add("Location_v1", "sys_loc_code", "MW-1");
            host.Add("FieldSample_v1", "sys_sample_code", "S1", "sys_loc_code", "MW-1");
            // The column error on S2 gives the single error in the status line and the single
            // alert listed below.
            host.Add("FieldSample_v1", "sys_sample_code", "S2", "sys_loc_code", "MW-1").SetColumnError("sample_name", "required");
            var form = host.Show<FieldSampleForm>("FieldSampleForm", "MW-1");
            // The status text is compared exactly, spacing included, so any change to its layout
            // fails this assert.
            Assert.Equal("SPM 0  SPM in EDD 0  ad hoc 3  errors 1", host.Main.DataStatus.Text);

            var alerts = new ListBox();
            // alerts starts as an empty ListBox, so if the dialog never opens the assert fails on
            // its items rather than on null.
            Host.OnDialog<SyreRa.Common.Forms.AlertErrorManager>(d => alerts = Host.All<ListBox>(d).Single(), DialogResult.OK);
            Host.Click(form, "Alerts: 1");
            Assert.Equal("FieldSample_v1.sample_name: required", alerts.Items[0]);

            // One snapshot per sample must be written to the temp folder, named as location and
            // sample code joined by a dash, plus .jpg.
            var files = host.Main.SaveSnapshots(System.IO.Path.GetTempPath());
            Assert.Equal(new[] { "MW-1-S1.jpg", "MW-1-S2.jpg" }, files.Select(System.IO.Path.GetFileName));
            Assert.True(files.All(System.IO.File.Exists));
        }
    }

    [Fact]
    public void ParametersControlShowsOneFieldPerParameterAndMakesParameterRowsOnTyping()
    {
        using (var host = new Host())
        {
            var sample = host.Add("FieldSample_v1", "sys_sample_code", "S1");
            host.Add("SampleParameter_v1", "sys_sample_code", "S1", "param_code", "flow_rate", "param_value", "4");
            // The control is built directly and placed on the selected tab instead of being opened
            // through host.Show, then bound to the seeded sample.
            var parameters = new ParametersControl(host.Main.Format, "SampleParameter_v1", "rt_location_param_type", "well", "sys_sample_code") { Dock = DockStyle.Fill };
            host.Main.Tabs.SelectedTab.Controls.Add(parameters);
            parameters.DisplayData(sample);
            var fields = ProxyControl.GetProxyControls(parameters);
            // One field per parameter, in this order: flow_rate, which has a seeded value, and
            // depth_to_bottom, which has none.
            Assert.Equal(new object[] { "flow_rate", "depth_to_bottom" }, fields.Select(f => f.Tag));
            Assert.Equal("4", fields[0].ProxyFormControl.Text);

            // Typing into the empty depth_to_bottom field must add a SampleParameter_v1 row for S1
            // that holds the typed value as the text "12".
            fields[1].ProxyFormControl.Text = "12";
            var added = host.Table("SampleParameter_v1").Select("param_code = 'depth_to_bottom'").Single();
            Assert.Equal(new object[] { "S1", "12" }, new[] { added["sys_sample_code"], added["param_value"] });
        }
    }
}
