// Stand-in for the Infragistics grid sort columns: sorts the grid by a column.
using System.ComponentModel;
namespace Infragistics.Win.UltraWinGrid
{
    public class SortedColumnsCollection
    {
        private readonly UltraGrid _grid;
        internal SortedColumnsCollection(UltraGrid grid) { _grid = grid; }
        /// <summary>
        /// Does nothing here: the grid stays sorted, unlike Infragistics, which removes the sort.
        /// </summary>
        public void Clear() { }
        public void Add(string key, bool descending)
        {
            if (_grid != null && _grid.Columns.Contains(key)) _grid.Sort(_grid.Columns[key], descending ? ListSortDirection.Descending : ListSortDirection.Ascending);
        }
        public void Add(UltraGridColumn column, bool descending)
        {
            if (_grid != null && column.GridColumn.DataGridView == _grid)
                _grid.Sort(column.GridColumn, descending ? ListSortDirection.Descending : ListSortDirection.Ascending);
        }
    }
}
