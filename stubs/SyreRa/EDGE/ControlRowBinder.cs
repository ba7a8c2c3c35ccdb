// Stand-in for the host's control-row binder: shows a column of the bound rows (the first meeting its conditions) in a
// control and writes edits back; typing with no row bound takes the row another binder of the form has for the same
// table and the same conditions (the row the first field typed made), else raises NoRowPresentForDataEntry.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using SyreRa.EDP;
using SyreRa.EDGE.Objects;
namespace SyreRa.EDGE
{
    public class ControlRowBinder : IControlRowBinder, IUserInputField
    {
        private readonly string _table, _column;
        private readonly Dictionary<string, string> _conditions = new Dictionary<string, string>();
        private readonly Dictionary<string, object> _newRowValues = new Dictionary<string, object>();
        private DataRow[] _rows = new DataRow[0];
        private bool _showing;
        private static readonly List<WeakReference<ControlRowBinder>> Binders = new List<WeakReference<ControlRowBinder>>();

        public ControlRowBinder(ref Control control, ref EddFormatDefinition edd, string table, string column)
            : this(control, table, column) { }

        public ControlRowBinder(Control control, EddFormatDefinition edd, string table, string column, string caption)
            : this(control, table, column) { Caption = caption; }

        protected ControlRowBinder(Control control, string table, string column)
        {
            Control = control;
            _table = table;
            _column = column;
            Hook(control);
            Binders.RemoveAll(w => !w.TryGetTarget(out _));
            Binders.Add(new WeakReference<ControlRowBinder>(this));
        }

        public event IControlRowBinder.NoRowPresentForDataEntryEventHandler NoRowPresentForDataEntry;
        public Control Control { get; private set; }
        public string Caption { get; private set; }
        public string TableName { get { return _table; } }
        public string ColumnName { get { return _column; } }
        public bool IgnoreControlEvents { get; set; }
        public bool AllowNoRowDataEntry { get; set; }
        public bool Enabled { get { return Control.Enabled; } set { Control.Enabled = value; } }

        public DataRow GetRow() { return _rows.Length > 0 ? _rows[0] : null; }
        public void ClearRow() { _rows = new DataRow[0]; Show(null); }
        public void Reset() { ClearRow(); }

        /// <summary>Only rows of the binder's table whose column holds the value are shown; a new row gets the value.</summary>
        public void AddCondition(string column, string value) { _conditions[column] = value; _newRowValues[column] = value; }
        public void AddNewRowValue(string column, object value) { _newRowValues[column] = value; }

        public void DisplayRows(ref DataRow[] rows)
        {
            _rows = (rows ?? new DataRow[0]).Where(r => _conditions.Count == 0 || (r.RowState != DataRowState.Deleted && r.Table.TableName == _table && _conditions.All(c => System.Convert.ToString(r[c.Key]) == c.Value))).ToArray();
            var row = GetRow();
            Show(row == null || !row.Table.Columns.Contains(_column) || row.IsNull(_column) ? null : row[_column]);
        }

        /// <summary>Writes the control's value into the row and binds the control to it.</summary>
        public void PopulateRow(ref DataRow row)
        {
            foreach (var v in _newRowValues) if (row.Table.Columns.Contains(v.Key)) row[v.Key] = v.Value ?? DBNull.Value;
            _rows = new[] { row };
            Write(ReadValue());
        }

        public static IControlRowBinder GetBinderForControl(List<IControlRowBinder> binders, Control control) { return binders.FirstOrDefault(b => b.Control == control); }

        protected virtual void Hook(Control control)
        {
            var date = control as DateTimePicker;
            if (date != null) date.ValueChanged += Edited; else control.TextChanged += Edited;
        }

        protected virtual void ShowValue(object value)
        {
            var date = Control as DateTimePicker;
            if (date != null) { if (value is DateTime) date.Value = (DateTime)value; else { DateTime d; if (value != null && DateTime.TryParse(value.ToString(), out d)) date.Value = d; } }
            else Control.Text = value == null ? "" : value.ToString();
        }

        protected virtual string ReadValue()
        {
            var date = Control as DateTimePicker;
            return date != null ? date.Value.ToString() : Control.Text;
        }

        private void Show(object value)
        {
            _showing = true;
            try { ShowValue(value); } finally { _showing = false; }
        }

        protected void Edited(object sender, EventArgs e)
        {
            if (_showing || IgnoreControlEvents) return;
            string value = ReadValue();
            if (_rows.Length == 0 && _conditions.Count > 0) _rows = SharedRows();
            if (_rows.Length == 0)
            {
                IControlRowBinder self = this;
                if (NoRowPresentForDataEntry != null) NoRowPresentForDataEntry(ref self, value);
                return;
            }
            Write(value);
        }

        /// <summary>The row of another binder of this form on the same table and the same conditions.</summary>
        private DataRow[] SharedRows()
        {
            foreach (var w in Binders)
            {
                ControlRowBinder b;
                if (!w.TryGetTarget(out b) || b == this || b._table != _table || b.Control.FindForm() != Control.FindForm()) continue;
                if (b._conditions.Count != _conditions.Count || _conditions.Any(c => !b._conditions.Contains(c))) continue;
                var row = b.GetRow();
                if (row != null && row.RowState != DataRowState.Deleted && row.RowState != DataRowState.Detached) return new[] { row };
            }
            return new DataRow[0];
        }

        private void Write(string value)
        {
            foreach (var row in _rows)
            {
                if (row.RowState == DataRowState.Deleted || !row.Table.Columns.Contains(_column)) continue;
                try { row[_column] = string.IsNullOrEmpty(value) ? (object)DBNull.Value : value; }
                catch (ArgumentException) { } catch (FormatException) { } catch (InvalidCastException) { }
            }
        }
    }
}
