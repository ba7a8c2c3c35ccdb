// Stand-in for the Infragistics grid rows, over the DataGridView's rows.
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinGrid
{
    public class RowsCollection
    {
        private readonly DataGridView _grid;
        public RowsCollection(DataGridView grid) { _grid = grid; }
        public int Count { get { return _grid.Rows.Count - (_grid.AllowUserToAddRows ? 1 : 0); } }
        public int VisibleRowCount { get { return _grid.Rows.GetRowCount(DataGridViewElementStates.Visible) - (_grid.AllowUserToAddRows ? 1 : 0); } }
    }
}
