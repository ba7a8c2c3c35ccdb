/*
 * Checks that errors ignored in the configuration tool stop counting for the host's tabs. In each
 * test the error text is queued for the Host, whose timer ticks the matching entries in the dialog
 * opened by ultraButton_ignoreError. The first test watches the location chooser's "! " mark on a
 * saved EDD. The second checks IgnoreErrorsDialog.RowHasError and EDGE_IgnoredErrors.txt.
 */
using System.Data;
using System.IO;
using System.Linq;
using EDGE_Configuration.Forms;
using SyreRa.EDGE;
using Xunit;

/// <summary>Errors the user chooses to ignore no longer count for the tabs.</summary>
public class IgnoreErrorsTests
{
    /// <summary>
    /// These are the chooser's item texts in index order, including the "! " error mark.
    /// </summary>
    static string[] Listed(ucLocationChooser chooser) { return Enumerable.Range(0, chooser.Items.Count).Select(chooser.ItemText).ToArray(); }

    /// <summary>On an EDD opened, typed into and saved in the host window, the tool opens; the Field Samples
    /// tab marks the location of the handler's error until the error is ignored.</summary>
    [Fact]
    public void AnErrorIgnoredOnASavedEddNoLongerMarksItsLocation()
    {
        using (var host = new Host())
        {
            host.Main.Show();
            host.Main.OpenEdd(host.Old("edd.xml", "<EDGE><Location_v1><sys_loc_code>MW-1</sys_loc_code></Location_v1><Location_v1><sys_loc_code>MW-2</sys_loc_code></Location_v1>"
                + "<FieldSample_v1><EDGE_rowID>1</EDGE_rowID><sys_sample_code>S-1</sys_sample_code><sys_loc_code>MW-1</sys_loc_code><sample_date>2099-01-01T00:00:00</sample_date></FieldSample_v1></EDGE>"));
            host.Main.Edd.Tables["Location_v1"].Rows[1]["loc_name"] = "Well two";
            host.Main.SaveEdd(host.File("saved.xml"));
            host.Main.Tabs.SelectedTab = host.Main.Tabs.TabPages["TabFieldSamples"];
            Assert.Equal(new[] { "! MW-1", "MW-2" }, Listed(host.Main.LocationChooser));

            // The exact error text is queued so the dialog ticks only that entry.
            host.Typed.Enqueue(host.Main.Edd.Tables["FieldSample_v1"].Rows[0].GetColumnError("sample_date"));
            Assert.True(host.Run(tool => { Host.Select(tool, "Tabs"); Host.Click(tool, "ultraButton_ignoreError"); }));
            // No message box may appear while ignoring.
            Assert.Empty(host.Messages);
            Assert.Equal(new[] { "MW-1", "MW-2" }, Listed(host.Main.LocationChooser));
        }
    }

    [Fact]
    public void ACheckedErrorIsIgnoredAndOthersStillCount()
    {
        using (var host = new Host())
        {
            DataTable locations = host.Main.GetFormat().Edd.Tables["Location_v1"];
            // Rows.Add fills the first column. AcceptChanges leaves both rows unchanged before the
            // errors are set.
            DataRow known = locations.Rows.Add("MW-1"), other = locations.Rows.Add("MW-2");
            locations.AcceptChanges();
            known.SetColumnError("loc_type", "Location type not in the list");
            other.SetColumnError("loc_type", "Location type not in the list");
            // The second row gets a second error, so ignoring the loc_type text still leaves it
            // with an error.
            other.SetColumnError("loc_name", "Name is required");
            Assert.True(IgnoreErrorsDialog.RowHasError(known));

            host.Typed.Enqueue("Location type not in the list");
            host.Run(tool => { Host.Select(tool, "Tabs"); Host.Click(tool, "ultraButton_ignoreError"); });

            Assert.False(IgnoreErrorsDialog.RowHasError(known));
            Assert.True(IgnoreErrorsDialog.RowHasError(other));
            // Only the ticked text is written to the ignore file.
            Assert.Equal(new[] { "Location type not in the list" }, File.ReadAllLines(host.File("EDGE_IgnoredErrors.txt")));
        }
    }
}
