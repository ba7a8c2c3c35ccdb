// Stand-in for the Infragistics grid column: a DataGridView column by key.
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGridColumn
    {
        internal UltraGridColumn(DataGridViewColumn column) { Column = column; }
        internal DataGridViewColumn Column { get; private set; }
        public string Key { get { return Column.Name; } }
        public bool Hidden { get { return !Column.Visible; } set { Column.Visible = !value; } }
        public ColumnHeader Header { get { return new ColumnHeader(Column); } }
        public override bool Equals(object obj) { var c = obj as UltraGridColumn; return c != null && c.Column == Column; }
        public override int GetHashCode() { return Column.GetHashCode(); }
    }
}
