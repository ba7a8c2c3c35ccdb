// Stand-in for the Infragistics column header (its position among the shown columns).
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinGrid
{
    public class ColumnHeader
    {
        private readonly DataGridViewColumn _column;
        public ColumnHeader(DataGridViewColumn column) { _column = column; }
        public int VisiblePosition { get { return _column.DisplayIndex; } set { _column.DisplayIndex = value; } }
    }
}
