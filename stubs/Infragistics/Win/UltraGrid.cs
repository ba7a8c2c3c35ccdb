// Stand-in for the Infragistics grid: a WinForms DataGridView.
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGrid : DataGridView
    {
        public UltraGrid() { DisplayLayout = new UltraGridLayout(this); }
        public UltraGridLayout DisplayLayout { get; private set; }
        public new RowsCollection Rows { get { return new RowsCollection(this); } }
        public UltraGridRow ActiveRow
        {
            get { return CurrentRow == null || CurrentRow.IsNewRow ? null : new UltraGridRow(CurrentRow); }
            set { CurrentCell = value == null ? null : value.Row.Cells.Cast<DataGridViewCell>().FirstOrDefault(c => c.Visible); }
        }
        public UltraGridCell ActiveCell { get { return CurrentCell == null ? null : new UltraGridCell(CurrentCell); } set { CurrentCell = value == null ? null : value.GridCell; } }
        public void DataBind() { var s = DataSource; DataSource = null; DataSource = s; }
        public event InitializeLayoutEventHandler InitializeLayout;
        public event CancelableCellEventHandler BeforeCellActivate;
        public event CellEventHandler AfterCellUpdate;
        public event AfterSelectChangeEventHandler AfterSelectChange;
        protected override void OnDataBindingComplete(DataGridViewBindingCompleteEventArgs e)
        {
            base.OnDataBindingComplete(e);
            if (e.ListChangedType == System.ComponentModel.ListChangedType.Reset && InitializeLayout != null) InitializeLayout(this, new InitializeLayoutEventArgs(DisplayLayout));
        }
        protected override void OnCellBeginEdit(DataGridViewCellCancelEventArgs e)
        {
            base.OnCellBeginEdit(e);
            if (BeforeCellActivate == null) return;
            var a = new CancelableCellEventArgs(new UltraGridCell(base.Rows[e.RowIndex].Cells[e.ColumnIndex]));
            BeforeCellActivate(this, a);
            e.Cancel = a.Cancel;
        }
        protected override void OnCellValueChanged(DataGridViewCellEventArgs e)
        {
            base.OnCellValueChanged(e);
            if (AfterCellUpdate != null && e.RowIndex >= 0 && e.ColumnIndex >= 0) AfterCellUpdate(this, new CellEventArgs(new UltraGridCell(base.Rows[e.RowIndex].Cells[e.ColumnIndex])));
        }
        protected override void OnSelectionChanged(System.EventArgs e)
        {
            base.OnSelectionChanged(e);
            if (AfterSelectChange != null) AfterSelectChange(this, new AfterSelectChangeEventArgs());
        }
    }
}
