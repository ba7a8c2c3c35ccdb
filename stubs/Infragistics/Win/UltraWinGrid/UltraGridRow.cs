// Stand-in for the Infragistics grid row: a DataGridView row (or a combo's list entry) and its cells.
using System.Collections.Generic;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGridRow
    {
        private readonly DataGridViewRow _row;
        private readonly UltraGrid _grid;
        private readonly UltraCombo _combo;
        private readonly Dictionary<string, UltraGridCell> _cells = new Dictionary<string, UltraGridCell>();

        public UltraGridRow(DataGridViewRow row, UltraGrid grid) { _row = row; _grid = grid; }
        public UltraGridRow(object listObject, UltraCombo combo) { ListObject = listObject; _combo = combo; }

        public object Tag { get; set; }
        public object ListObject { get; private set; }

        public CellsCollection Cells { get { return new CellsCollection(this); } }

        public bool Selected
        {
            get { return _row != null ? _row.Selected : _combo.SelectedItem == ListObject; }
            set { if (_row != null) _row.Selected = value; else if (value) _combo.SelectedItem = ListObject; }
        }

        internal object Bound { get { return _row != null ? _row.DataBoundItem : ListObject; } }

        public class CellsCollection
        {
            private readonly UltraGridRow _owner;
            public CellsCollection(UltraGridRow owner) { _owner = owner; }
            public UltraGridCell this[string key]
            {
                get
                {
                    UltraGridCell cell;
                    if (_owner._cells.TryGetValue(key, out cell)) return cell;
                    foreach (DataGridViewColumn c in _owner._grid.Columns)
                        if (_owner._grid.Wrap(c).Key == key)
                            return _owner._cells[key] = new UltraGridCell(_owner._row.Cells[c.Index], _owner, _owner._grid.Wrap(c));
                    throw new KeyNotFoundException(key);
                }
            }
        }
    }
}
