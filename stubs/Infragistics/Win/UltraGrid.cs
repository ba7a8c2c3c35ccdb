// Stand-in for the Infragistics grid: a WinForms DataGridView, with the Infragistics layout, rows (its data rows: not the new-row line nor a row leaving its list),
// cells and events mapped onto its own; a cell with a value list (its own, else its column's) or a drop-down
// grid is edited in a drop-down of the list.
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGrid : DataGridView
    {
        private readonly Dictionary<object, UltraGridRow> _rows = new Dictionary<object, UltraGridRow>();
        private readonly Dictionary<DataGridViewColumn, UltraGridColumn> _columns = new Dictionary<DataGridViewColumn, UltraGridColumn>();
        private bool _rowChanged;

        public UltraGrid() { DisplayLayout = new UltraGridLayout(new UltraGridBand(this)); AllowUserToAddRows = false; }

        public UltraGridLayout DisplayLayout { get; private set; }
        public new RowsCollection Rows { get { var list = new List<UltraGridRow>(); foreach (DataGridViewRow r in base.Rows) if (!r.IsNewRow && (r.DataBoundItem != null || DataSource == null)) list.Add(Wrap(r)); return new RowsCollection(list); } }

        public event CellEventHandler AfterCellUpdate;
        public event CellEventHandler CellChange;
        public event RowEventHandler AfterRowUpdate;
        public event ClickCellEventHandler ClickCell;
        public event CancelableCellEventHandler BeforeCellActivate;
        public event InitializeLayoutEventHandler InitializeLayout;
        public event AfterSelectChangeEventHandler AfterSelectChange;

        public UltraGridRow ActiveRow
        {
            get { return CurrentRow == null ? null : Wrap(CurrentRow); }
            set { var r = value == null ? null : value.GridRow(); CurrentCell = r == null ? null : r.Cells.Cast<DataGridViewCell>().FirstOrDefault(c => c.Visible); }
        }
        public UltraGridCell ActiveCell
        {
            get { return CurrentCell == null ? null : Cell(CurrentCell.RowIndex, CurrentCell.ColumnIndex); }
            set { CurrentCell = value == null ? null : value.Row.GridRow().Cells[value.Column.GridColumn.Index]; }
        }

        public void DataBind() { if (BindingContext == null) BindingContext = new BindingContext(); }

        protected override void OnSelectionChanged(System.EventArgs e)
        {
            base.OnSelectionChanged(e);
            if (AfterSelectChange != null) AfterSelectChange(this, new AfterSelectChangeEventArgs());
        }

        internal UltraGridRow Wrap(DataGridViewRow r)
        {
            UltraGridRow row;
            object key = r.DataBoundItem is System.Data.DataRowView ? ((System.Data.DataRowView)r.DataBoundItem).Row : (object)r;
            if (!_rows.TryGetValue(key, out row)) _rows[key] = row = new UltraGridRow(r, this);
            return row;
        }

        internal UltraGridColumn Wrap(DataGridViewColumn c)
        {
            UltraGridColumn col;
            if (!_columns.TryGetValue(c, out col)) _columns[c] = col = new UltraGridColumn(c);
            return col;
        }

        private UltraGridCell Cell(int row, int column) { return Wrap(base.Rows[row]).Cells[Wrap(Columns[column]).Key]; }

        protected override void OnDataSourceChanged(System.EventArgs e)
        {
            _rows.Clear();
            base.OnDataSourceChanged(e);
            if (DataSource != null) InitializeLayout?.Invoke(this, new InitializeLayoutEventArgs(DisplayLayout));
        }

        protected override void OnCellValueChanged(DataGridViewCellEventArgs e)
        {
            base.OnCellValueChanged(e);
            if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
            _rowChanged = true;
            var cell = Cell(e.RowIndex, e.ColumnIndex);
            // CellChange fires here only after the value is committed, together with
            // AfterCellUpdate; Infragistics raises it while the cell is still being edited, before
            // the value is stored.
            CellChange?.Invoke(this, new CellEventArgs(cell));
            AfterCellUpdate?.Invoke(this, new CellEventArgs(cell));
        }

        protected override void OnRowValidated(DataGridViewCellEventArgs e)
        {
            base.OnRowValidated(e);
            if (_rowChanged && e.RowIndex >= 0) { _rowChanged = false; AfterRowUpdate?.Invoke(this, new RowEventArgs(Wrap(base.Rows[e.RowIndex]))); }
        }

        protected override void OnCellClick(DataGridViewCellEventArgs e)
        {
            base.OnCellClick(e);
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0) ClickCell?.Invoke(this, new ClickCellEventArgs(Cell(e.RowIndex, e.ColumnIndex)));
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0 && List(base.Rows[e.RowIndex].Cells[e.ColumnIndex]) != null) BeginEdit(false);
        }

        private ComboBox _dropDown;
        private ValueList List(DataGridViewCell cell) { return cell.Tag is UltraDropDown ? ((UltraDropDown)cell.Tag).Shown() : cell.Tag as ValueList ?? Wrap(cell.OwningColumn).ValueList; }

        /// <summary>Shows the drop-down of the cell's value list over the cell; true if it has one.</summary>
        private bool DropDown(DataGridViewCell cell)
        {
            ValueList list = List(cell);
            if (list == null) return false;
            if (_dropDown == null)
            {
                _dropDown = new ComboBox { Visible = false };
                _dropDown.SelectionChangeCommitted += (s, e) => Focus();
                _dropDown.Leave += (s, e) => CloseDropDown(true);
                _dropDown.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) Focus(); else if (e.KeyCode == Keys.Escape) CloseDropDown(false); };
                Controls.Add(_dropDown);
            }
            _dropDown.Tag = cell;
            _dropDown.DropDownStyle = Wrap(cell.OwningColumn).Style == ColumnStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown;
            _dropDown.Items.Clear();
            _dropDown.Items.AddRange(list.Sorted().ToArray());
            _dropDown.SelectedItem = list.ValueListItems.Find(i => Equals(System.Convert.ToString(i.DataValue), System.Convert.ToString(cell.Value)));
            if (_dropDown.SelectedItem == null && _dropDown.DropDownStyle == ComboBoxStyle.DropDown) _dropDown.Text = System.Convert.ToString(cell.Value);
            _dropDown.Bounds = GetCellDisplayRectangle(cell.ColumnIndex, cell.RowIndex, false);
            _dropDown.Visible = true;
            _dropDown.Focus();
            _dropDown.DroppedDown = true;
            return true;
        }

        /// <summary>Hides the drop-down; the chosen item's value (or the typed text) goes to the cell.</summary>
        private void CloseDropDown(bool commit)
        {
            var cell = _dropDown.Tag as DataGridViewCell;
            if (cell == null) return;
            _dropDown.Tag = null;
            _dropDown.Visible = false;
            var item = _dropDown.SelectedItem as ValueListItem;
            object value = item != null ? item.DataValue : _dropDown.DropDownStyle == ComboBoxStyle.DropDown ? _dropDown.Text : null;
            if (commit && value != null && cell.DataGridView == this && System.Convert.ToString(value) != System.Convert.ToString(cell.Value)) cell.Value = value;
        }

        protected override void OnCellBeginEdit(DataGridViewCellCancelEventArgs e)
        {
            base.OnCellBeginEdit(e);
            if (e.RowIndex < 0 || e.ColumnIndex < 0) return;
            var args = new CancelableCellEventArgs(Cell(e.RowIndex, e.ColumnIndex));
            // Raised here when editing starts, and Cancel stops the edit; Infragistics raises it
            // before a cell becomes active, and Cancel keeps the cell from activating.
            BeforeCellActivate?.Invoke(this, args);
            e.Cancel = args.Cancel || DropDown(base.Rows[e.RowIndex].Cells[e.ColumnIndex]);
        }
    }
}
