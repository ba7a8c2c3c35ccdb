// Stand-in for the Infragistics grid columns of a band, by key.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinGrid
{
    public class ColumnsCollection : IEnumerable<UltraGridColumn>
    {
        private readonly UltraGrid _grid;
        internal ColumnsCollection(UltraGrid grid) { _grid = grid; }
        public bool Exists(string key) { return _grid.Columns.Contains(key); }
        public UltraGridColumn this[string key] { get { return new UltraGridColumn(_grid.Columns[key]); } }
        public UltraGridColumn this[int index] { get { return new UltraGridColumn(_grid.Columns[index]); } }
        public int Count { get { return _grid.Columns.Count; } }
        public IEnumerator<UltraGridColumn> GetEnumerator() { return _grid.Columns.Cast<DataGridViewColumn>().Select(c => new UltraGridColumn(c)).ToList().GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
