// Stand-in for the Infragistics status bar: a WinForms StatusStrip.
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinStatusBar
{
    public class UltraStatusBar : StatusStrip
    {
        public StatusPanelsCollection Panels { get; } = new StatusPanelsCollection();
    }
}
