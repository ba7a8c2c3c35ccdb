// Stand-in for the Infragistics grid row: a DataGridView row and the data row behind it.
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGridRow
    {
        internal UltraGridRow(DataGridViewRow row) { Row = row; }
        internal DataGridViewRow Row { get; private set; }
        public object ListObject { get { return Row.DataBoundItem; } }
        public int Index { get { return Row.Index; } }
        public bool Hidden
        {
            get { return !Row.Visible; }
            set { if (Row.DataGridView != null && Row.DataGridView.CurrentRow == Row && value) Row.DataGridView.CurrentCell = null; Row.Visible = !value; }
        }
        public bool HiddenResolved { get { return !Row.Visible; } }
        public bool Selected { get { return Row.Selected; } set { Row.Selected = value; } }
        public override bool Equals(object obj) { var r = obj as UltraGridRow; return r != null && r.Row == Row; }
        public override int GetHashCode() { return Row.GetHashCode(); }
    }
}
