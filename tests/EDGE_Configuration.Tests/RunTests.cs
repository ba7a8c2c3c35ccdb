/*
 * Checks whether Run agrees to open: with an open format it shows the format's sections in the
 * category tree, returns true and records no message. It returns false and records a resource
 * message when no format is open, when the format is zipped, or when the EDD has unsaved rows.
 */
using System.Data;
using System.Linq;
using Xunit;

/// <summary>The tool opens from the host on the open format, and refuses when it can't configure it.</summary>
public class RunTests
{
    [Fact]
    public void OpensOnTheFormatAndReturnsOkWhenClosed()
    {
        using (var host = new Host())
        {
            // The callback runs while the tool is open; here it checks that FormatSections lists
            // Location_v1 among its child nodes.
            bool ok = host.Run(tool => Assert.Contains("Location_v1", Host.Find<System.Windows.Forms.TreeView>(tool, "_categoryUltraTree").Nodes["FormatSections"].Nodes.Cast<System.Windows.Forms.TreeNode>().Select(n => n.Text)));
            Assert.True(ok);
            Assert.Empty(host.Messages);
        }
    }

    [Fact]
    public void RefusesWithAMessageWhenNoFormatIsOpen()
    {
        using (var host = new Host(open: false))
        {
            Assert.False(host.Run());
            Assert.Equal(new[] { EDGE_Configuration.My.Resources.msg_FormatMustOpenForConfig }, host.Messages);
        }
    }

    [Fact]
    public void RefusesAZippedFormatAndAnEddWithUnsavedChanges()
    {
        using (var host = new Host())
        {
            host.Main.GetFormat().FormatZip = true;
            Assert.False(host.Run());
            // FormatZip is reset so that the second refusal can only come from the unsaved row.
            host.Main.GetFormat().FormatZip = false;
            // Adding an unsaved row to Location_v1 leaves the EDD with pending changes.
            host.Main.GetFormat().Edd.Tables["Location_v1"].Rows.Add("MW-1");
            Assert.False(host.Run());
            // Both refusals happen on one host, so their messages are expected in call order.
            Assert.Equal(new[] { EDGE_Configuration.My.Resources.msg_UnableToEditIfFormatZip, EDGE_Configuration.My.Resources.msg_MustSaveEddBeforeConfig }, host.Messages);
        }
    }
}
