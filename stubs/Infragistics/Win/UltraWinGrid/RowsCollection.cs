// Stand-in for the Infragistics rows collection of a grid or combo.
using System.Collections.Generic;

namespace Infragistics.Win.UltraWinGrid
{
    public class RowsCollection : IEnumerable<UltraGridRow>
    {
        private readonly List<UltraGridRow> _rows;
        public RowsCollection(List<UltraGridRow> rows) { _rows = rows; }
        public int Count { get { return _rows.Count; } }
        public int VisibleRowCount { get { int n = 0; foreach (var r in _rows) { var g = r.GridRow(); if (g == null || g.Visible) n++; } return n; } }
        public UltraGridRow this[int index] { get { return _rows[index]; } }
        public RowEnumerator GetEnumerator() { return new RowEnumerator(_rows); }
        IEnumerator<UltraGridRow> IEnumerable<UltraGridRow>.GetEnumerator() { return GetEnumerator(); }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
