// Stand-in for the Infragistics band's columns, over the DataGridView's columns.
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinGrid
{
    public class ColumnsCollection : IEnumerable<UltraGridColumn>
    {
        private readonly DataGridView _grid;
        public ColumnsCollection(DataGridView grid) { _grid = grid; }
        public UltraGridColumn this[string key] { get { return new UltraGridColumn(_grid.Columns[key]); } }
        public IEnumerator<UltraGridColumn> GetEnumerator()
        {
            return _grid.Columns.Cast<DataGridViewColumn>().Select(c => new UltraGridColumn(c)).GetEnumerator();
        }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
