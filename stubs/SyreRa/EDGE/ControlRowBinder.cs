// Stand-in for the host's control-to-EDD-column binder: shows the matching row's value, writes typed values back.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using SyreRa.EDP;
namespace SyreRa.EDGE
{
    public class ControlRowBinder : IControlRowBinder
    {
        private readonly EddFormatDefinition _edd;
        private readonly Dictionary<string, string> _conditions = new Dictionary<string, string>();
        protected readonly Dictionary<string, object> NewRowValues = new Dictionary<string, object>();
        private DataRow _row;
        public ControlRowBinder(Control control, EddFormatDefinition edd, string tableName, string columnName, string caption)
        {
            Control = control; _edd = edd; TableName = tableName; ColumnName = columnName; Caption = caption;
            control.Validated += (s, e) => Write();
        }
        public event NoRowPresentForDataEntryEventHandler NoRowPresentForDataEntry;
        public Control Control { get; private set; }
        public string Caption { get; private set; }
        public string TableName { get; private set; }
        public string ColumnName { get; private set; }
        public DataRow GetRow { get { return _row; } }
        public bool AllowNoRowDataEntry { get; set; }
        public bool IgnoreControlEvents { get; set; }
        public bool Enabled { get { return Control.Enabled; } set { Control.Enabled = value; } }
        public void AddCondition(string column, string value) { _conditions[column] = value; NewRowValues[column] = value; }
        public void AddNewRowValue(string column, object value) { NewRowValues[column] = value; }
        public void Reset() { _row = null; IgnoreControlEvents = true; Control.Text = ""; IgnoreControlEvents = false; }
        /// <summary>Shows the first row meeting the conditions.</summary>
        public void DisplayRows(DataRow[] rows)
        {
            _row = rows == null ? null : rows.FirstOrDefault(r => r.RowState != DataRowState.Deleted && r.Table.TableName == TableName && _conditions.All(c => Convert.ToString(r[c.Key]) == c.Value));
            IgnoreControlEvents = true;
            Control.Text = _row == null || !_row.Table.Columns.Contains(ColumnName) ? "" : Convert.ToString(_row[ColumnName]);
            IgnoreControlEvents = false;
        }
        public void PopulateRow(DataRow row) { foreach (var v in NewRowValues) if (row.Table.Columns.Contains(v.Key)) row[v.Key] = v.Value ?? DBNull.Value; }
        private void Write()
        {
            if (IgnoreControlEvents) return;
            if (_row == null && NoRowPresentForDataEntry != null && Control.Text.Length > 0) NoRowPresentForDataEntry(this, Control.Text);
            if (_row == null || !_row.Table.Columns.Contains(ColumnName)) return;
            object v = Control.Text.Length == 0 ? (object)DBNull.Value : Control.Text;
            if (!Equals(_row[ColumnName], v)) _row[ColumnName] = v;
        }
        /// <summary>Sets the row a binder writes to (after NoRowPresentForDataEntry made it).</summary>
        public void SetRow(DataRow row) { _row = row; Write(); }
        public static IControlRowBinder GetBinderForControl(List<IControlRowBinder> binders, Control control) { return binders.FirstOrDefault(b => b.Control == control); }
    }
}
