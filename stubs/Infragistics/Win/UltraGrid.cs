// Stand-in for the Infragistics grid: a WinForms DataGridView.
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGrid : DataGridView
    {
    }
}
