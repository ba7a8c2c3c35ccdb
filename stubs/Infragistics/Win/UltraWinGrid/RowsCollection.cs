// Stand-in for the Infragistics grid rows (the data rows, without the new-row line).
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinGrid
{
    public class RowsCollection : IEnumerable<UltraGridRow>
    {
        private readonly DataGridView _grid;
        internal RowsCollection(DataGridView grid) { _grid = grid; }
        private IEnumerable<UltraGridRow> All { get { return _grid.Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow).Select(r => new UltraGridRow(r)).ToList(); } }
        public int Count { get { return All.Count(); } }
        public int VisibleRowCount { get { return All.Count(r => !r.Hidden); } }
        public UltraGridRow this[int index] { get { return All.ElementAt(index); } }
        public RowEnumerator GetEnumerator() { return new RowEnumerator(All); }
        IEnumerator<UltraGridRow> IEnumerable<UltraGridRow>.GetEnumerator() { return GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
