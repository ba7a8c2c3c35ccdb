// Stand-in for the Infragistics tab page: a WinForms TabPage.
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinTabControl
{
    public class UltraTabPageControl : TabPage
    {
    }
}
