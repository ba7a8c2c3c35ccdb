// Stand-in for the Infragistics status bar: a WinForms StatusStrip showing its panels (after EndInit).
using System.ComponentModel;
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinStatusBar
{
    public class UltraStatusBar : StatusStrip, ISupportInitialize
    {
        public StatusPanelsCollection Panels { get; } = new StatusPanelsCollection();
        public void BeginInit() { }
        public void EndInit() { foreach (UltraStatusPanel p in Panels) Items.Add(p.Show()); }
    }
}
