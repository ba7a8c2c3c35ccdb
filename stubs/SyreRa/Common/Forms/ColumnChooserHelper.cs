// Stand-in for the host's column chooser: a dialog ticking which grid columns are shown.
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
namespace SyreRa.Common.Forms
{
    public static class ColumnChooserHelper
    {
        public static Form GetColumnChooser(ref UltraGrid grid)
        {
            var dialog = new Form { Text = "Columns", Width = 300, Height = 400 };
            var list = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
            var columns = grid.Columns.Cast<DataGridViewColumn>().OrderBy(c => c.DisplayIndex).ToList();
            foreach (var c in columns) list.Items.Add(c.HeaderText, c.Visible);
            list.ItemCheck += (s, e) => columns[e.Index].Visible = e.NewValue == CheckState.Checked;
            var ok = new Button { Text = "OK", Dock = DockStyle.Bottom, DialogResult = DialogResult.OK };
            dialog.Controls.Add(list);
            dialog.Controls.Add(ok);
            return dialog;
        }
    }
}
