using System.Data;
using System.IO;
using EDGE_Configuration.Forms;
using Xunit;

/// <summary>C14: errors the user chooses to ignore no longer count for the tabs.</summary>
public class IgnoreErrorsTests
{
    [Fact]
    public void ACheckedErrorIsIgnoredAndOthersStillCount()
    {
        using (var host = new Host())
        {
            DataTable locations = host.Main.GetFormat().Edd.Tables["Location_v1"];
            DataRow known = locations.Rows.Add("MW-1"), other = locations.Rows.Add("MW-2");
            locations.AcceptChanges();
            known.SetColumnError("loc_type", "Location type not in the list");
            other.SetColumnError("loc_type", "Location type not in the list");
            other.SetColumnError("loc_name", "Name is required");
            Assert.True(IgnoreErrorsDialog.RowHasError(known));

            host.Typed.Enqueue("Location type not in the list");
            host.Run(tool => { Host.Select(tool, "Tabs"); Host.Click(tool, "ultraButton_ignoreError"); });

            Assert.False(IgnoreErrorsDialog.RowHasError(known));
            Assert.True(IgnoreErrorsDialog.RowHasError(other));
            Assert.Equal(new[] { "Location type not in the list" }, File.ReadAllLines(host.File("EDGE_IgnoredErrors.txt")));
        }
    }
}
