// Stand-in for the Infragistics panel: a WinForms Panel whose client area holds the controls.
using System.Windows.Forms;
namespace Infragistics.Win.Misc
{
    public class UltraPanel : Panel
    {
        public UltraPanel() { ClientArea = new Panel { Dock = DockStyle.Fill }; Controls.Add(ClientArea); }
        public Panel ClientArea { get; private set; }
        public Appearance Appearance { get; set; } = new Appearance();
    }
}
