// Stand-in for the host's location chooser: a list of the EDD's location rows (comment rows left out), those the
// selected tab has errors at marked.
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
namespace SyreRa.EDGE
{
    public class ucLocationChooser : ListBox, IApplicationComponentLocationChooser
    {
        private string _column;

        public ucLocationChooser() { SelectionMode = SelectionMode.MultiExtended; DrawMode = DrawMode.OwnerDrawFixed; }

        private SyreRa.EDGE.Data.IProxyTable _errorTab;
        /// <summary>The selected tab, asked for each location whether its rows there are in error.</summary>
        public SyreRa.EDGE.Data.IProxyTable ErrorTab { get { return _errorTab; } set { _errorTab = value; Invalidate(); } }

        /// <summary>A location as listed: its key, marked "!" when the tab has errors there.</summary>
        public string ItemText(int index)
        {
            DataRow row = ((Item)Items[index]).Row;
            bool live = row.RowState != DataRowState.Deleted && row.RowState != DataRowState.Detached;
            return (live && _errorTab != null && _errorTab.TabInError(row) ? "! " : "") + Items[index];
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            if (e.Index >= 0 && e.Index < Items.Count) TextRenderer.DrawText(e.Graphics, ItemText(e.Index), e.Font, e.Bounds, e.ForeColor, TextFormatFlags.Left);
        }

        public void Fill(DataTable locations, string keyColumn)
        {
            _column = keyColumn;
            Items.Clear();
            if (locations != null)
                foreach (DataRow row in locations.Rows) if (row.RowState != DataRowState.Deleted && !(locations.DataSet is EDP.EddFormatDefinition edd && edd.IsCommentRow(row))) Items.Add(new Item(row, keyColumn));
        }

        public List<DataRow> GetSelectedLocations() { return SelectedItems.Cast<Item>().Select(i => i.Row).ToList(); }

        /// <summary>Redraws the location's entry (its key may have changed).</summary>
        public void UpdateDataStatus(DataRow locationRow)
        {
            for (int i = 0; i < Items.Count; i++)
                if (((Item)Items[i]).Row == locationRow) RefreshItem(i);
        }

        private class Item
        {
            public Item(DataRow row, string column) { Row = row; _column = column; }
            public readonly DataRow Row;
            private readonly string _column;
            public override string ToString() { return Row.RowState == DataRowState.Deleted || Row.RowState == DataRowState.Detached ? "" : Row[_column].ToString(); }
        }
    }
}
