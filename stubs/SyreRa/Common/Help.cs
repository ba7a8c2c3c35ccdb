// Stand-in for the host's help: F1 on a form.
using System.Windows.Forms;
namespace SyreRa.Common
{
    public static class Help
    {
        public static void HelpRequested(object sender, HelpEventArgs hlpevent) { hlpevent.Handled = true; }
    }
}
