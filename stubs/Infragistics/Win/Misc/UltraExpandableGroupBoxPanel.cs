// Stand-in for the Infragistics panel of an expandable group box: a WinForms Panel.
using System.Windows.Forms;
namespace Infragistics.Win.Misc
{
    public class UltraExpandableGroupBoxPanel : Panel
    {
    }
}
