// Stand-in for the Infragistics grid column, over a DataGridViewColumn.
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGridColumn
    {
        private readonly DataGridViewColumn _column;
        public UltraGridColumn(DataGridViewColumn column) { _column = column; Header = new ColumnHeader(column); }
        public string Key { get { return _column.Name; } }
        public bool Hidden { get { return !_column.Visible; } set { _column.Visible = !value; } }
        public ColumnHeader Header { get; private set; }
    }
}
