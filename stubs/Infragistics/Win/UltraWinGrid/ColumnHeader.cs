// Stand-in for the Infragistics grid column header: caption and position.
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinGrid
{
    public class ColumnHeader
    {
        private readonly DataGridViewColumn _column;
        internal ColumnHeader(DataGridViewColumn column) { _column = column; }
        public string Caption { get { return _column.HeaderText; } set { _column.HeaderText = value; } }
        public int VisiblePosition { get { return _column.DisplayIndex; } set { _column.DisplayIndex = value; } }
    }
}
