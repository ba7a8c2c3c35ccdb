// Stand-in for the Infragistics grid cell: a DataGridView cell; values go to the bound row.
using System;
using System.Data;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGridCell
    {
        public UltraGridCell(UltraGridRow row, UltraGridColumn column) { Row = row; Column = column; }
        private DataGridViewCell _cell { get { return Row.GridRow().Cells[Column.GridColumn.Index]; } }
        public UltraGridRow Row { get; private set; }
        public UltraGridColumn Column { get; private set; }
        public Appearance Appearance { get { return new Appearance(_cell.Style); } }
        public ColumnStyle Style { get; set; }
        public object ValueList { get { return _cell.Tag; } set { _cell.Tag = value; } }
        public object ValueListResolved { get { return ValueList; } }

        public object Value
        {
            get
            {
                var view = Row.ListObject as DataRowView;
                return view != null && view.Row.Table.Columns.Contains(Column.Key) ? view.Row[Column.Key] : _cell.Value;
            }
            set
            {
                var view = Row.ListObject as DataRowView;
                if (view != null && view.Row.Table.Columns.Contains(Column.Key)) view.Row[Column.Key] = value ?? DBNull.Value;
                else _cell.Value = value;
            }
        }

        public string Text { get { var v = Value; return v == null || v is DBNull ? string.Empty : v.ToString(); } }

        /// <summary>
        /// Any value but AllowEdit just makes the cell read-only and reads back as ActivateOnly;
        /// Infragistics keeps the value that was set, and Disabled also stops the cell from being
        /// activated.
        /// </summary>
        public Activation Activation
        {
            get { return _cell.ReadOnly ? Activation.ActivateOnly : Activation.AllowEdit; }
            set { _cell.ReadOnly = value != Activation.AllowEdit; }
        }
    }

    public enum Activation { AllowEdit, ActivateOnly, NoEdit, Disabled }
}
