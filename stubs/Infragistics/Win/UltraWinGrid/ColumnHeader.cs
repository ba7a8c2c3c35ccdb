// Stand-in for the Infragistics column header: caption and position among the shown columns.
using System;
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinGrid
{
    public class ColumnHeader
    {
        private readonly DataGridViewColumn _column;
        public ColumnHeader(DataGridViewColumn column) { _column = column; }
        public string Caption { get { return _column.HeaderText; } set { _column.HeaderText = value; } }
        public int VisiblePosition
        {
            get { return _column.DataGridView == null ? _column.Index : _column.DisplayIndex; }
            // Dropped while the column has no grid; Infragistics keeps it.
            set { if (_column.DataGridView != null) _column.DisplayIndex = Math.Min(value, _column.DataGridView.Columns.Count - 1); }
        }
        public HeaderCheckBoxVisibility CheckBoxVisibility { get; set; }
    }
}
