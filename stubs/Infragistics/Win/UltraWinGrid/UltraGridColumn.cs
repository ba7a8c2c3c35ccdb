// Stand-in for the Infragistics grid column: a DataGridView column.
using System;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGridColumn
    {
        public UltraGridColumn(DataGridViewColumn column) { GridColumn = column; Header = new ColumnHeader(column); }
        internal DataGridViewColumn GridColumn { get; private set; }
        public ColumnHeader Header { get; private set; }
        public string Key
        {
            get { return string.IsNullOrEmpty(GridColumn.DataPropertyName) ? GridColumn.Name : GridColumn.DataPropertyName; }
            set { GridColumn.Name = value; if (GridColumn.DataGridView == null || GridColumn.IsDataBound == false) GridColumn.DataPropertyName = value; }
        }
        public int Width { get { return GridColumn.Width; } set { GridColumn.Width = value; } }
        public bool Hidden { get { return !GridColumn.Visible; } set { GridColumn.Visible = !value; } }
        public Type DataType { get { return GridColumn.ValueType; } set { GridColumn.ValueType = value; } }
        /// <summary>
        /// Style, ValueList and EditorComponent are only stored here; in Infragistics they choose
        /// the editor of the column's cells.
        /// </summary>
        public ColumnStyle Style { get; set; }
        public ValueList ValueList { get; set; }
        public object EditorComponent { get; set; }
    }
}
