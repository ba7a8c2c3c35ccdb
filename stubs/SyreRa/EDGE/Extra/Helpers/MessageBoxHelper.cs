// Stand-in for the host's message box helper.
using System.Windows.Forms;

namespace SyreRa.EDGE.Extra.Helpers
{
    public static class MessageBoxHelper
    {
        public static void ShowError(string message) { MessageBox.Show(message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error); }
    }
}
