// Stand-in for the Infragistics panel: a WinForms Panel that is its own client area (controls added to
// either show in it).
using System.Windows.Forms;
namespace Infragistics.Win.Misc
{
    public class UltraPanel : Panel
    {
        public Panel ClientArea { get { return this; } }
        public Appearance Appearance { get; set; } = new Appearance();
    }
}
