// Stand-in for the Infragistics grid row: a row of the grid's data (its DataGridView row is found
// again when the grid rebuilds its rows), or an entry of a combo's list; and its cells.
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGridRow
    {
        private DataGridViewRow _row;
        private readonly UltraGrid _grid;
        private readonly UltraCombo _combo;
        private readonly object _listObject;
        private readonly Dictionary<string, UltraGridCell> _cells = new Dictionary<string, UltraGridCell>();

        public UltraGridRow(DataGridViewRow row, UltraGrid grid) { _row = row; _grid = grid; _listObject = row.DataBoundItem; }
        public UltraGridRow(object listObject, UltraCombo combo) { _listObject = listObject; _combo = combo; }

        public object Tag { get; set; }
        /// <summary>
        /// A combo entry has no DataGridView row, so its Index is -1 here; in Infragistics a combo
        /// row has its position in the list.
        /// </summary>
        public int Index { get { var r = GridRow(); return r == null ? -1 : r.Index; } }
        public bool HiddenResolved { get { return Hidden; } }
        private bool _hidden; // a list entry's
        public bool Hidden { get { var r = GridRow(); return r != null ? !r.Visible : _hidden; } set { var r = GridRow(); if (r != null) r.Visible = !value; else _hidden = value; } }
        public object ListObject { get { var r = GridRow(); return r != null && r.DataBoundItem != null ? r.DataBoundItem : _listObject; } }

        /// <summary>The DataGridView row now showing this row's data.</summary>
        internal DataGridViewRow GridRow()
        {
            if (_grid == null) return null;
            if (_row.DataGridView != _grid || !Same(_row.DataBoundItem))
                _row = ((DataGridView)_grid).Rows.Cast<DataGridViewRow>().FirstOrDefault(r => Same(r.DataBoundItem)) ?? _row;
            return _row;
        }

        private bool Same(object bound)
        {
            var a = bound as DataRowView; var b = _listObject as DataRowView;
            return a != null && b != null ? a.Row == b.Row : bound == _listObject;
        }

        public CellsCollection Cells { get { return new CellsCollection(this); } }

        public bool Selected
        {
            get { return _grid != null ? GridRow().Selected : _combo.SelectedItem == _listObject; }
            set { if (_grid != null) GridRow().Selected = value; else if (value) _combo.SelectedItem = _listObject; }
        }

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
                    foreach (DataGridViewColumn c in ((DataGridView)_owner._grid).Columns)
                        if (_owner._grid.Wrap(c).Key == key)
                            return _owner._cells[key] = new UltraGridCell(_owner, _owner._grid.Wrap(c));
                    throw new KeyNotFoundException(key);
                }
            }
        }
    }
}
