// Stand-in for the Infragistics shared-controls page of a tab control (not shown as a tab).
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinTabControl
{
    public class UltraTabSharedControlsPage : Panel
    {
    }
}
