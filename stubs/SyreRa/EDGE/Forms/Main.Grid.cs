// Stand-in for the host grid's calls into the format's handler: after a cell edit
// Grid_AfterCellUpdate, on a cell button (the file_name column's) Grid_ClickCellButton.
using System.Windows.Forms;

namespace SyreRa.EDGE.Forms
{
    public partial class Main
    {
        private DataGridView GridHooks(DataGridView grid)
        {
            grid.DataBindingComplete += (s, e) =>
            {
                DataGridViewColumn file = grid.Columns["file_name"];
                if (file == null || file is DataGridViewButtonColumn) return;
                int index = file.Index;
                grid.Columns.RemoveAt(index);
                grid.Columns.Insert(index, new DataGridViewButtonColumn { Name = file.Name, DataPropertyName = file.DataPropertyName, HeaderText = file.HeaderText });
            };
            grid.CellEndEdit += (s, e) => Edd.CustomHandler.Grid_AfterCellUpdate(grid, new GridCellEventArgs(grid, e.RowIndex, e.ColumnIndex), new GridCellEventArgs.Edp());
            grid.CellContentClick += (s, e) =>
            {
                if (e.RowIndex >= 0 && grid.Columns[e.ColumnIndex] is DataGridViewButtonColumn && grid.Rows[e.RowIndex].DataBoundItem != null)
                    Edd.CustomHandler.Grid_ClickCellButton(grid, new GridCellEventArgs(grid, e.RowIndex, e.ColumnIndex), new GridCellEventArgs.Edp());
            };
            return grid;
        }
    }
}
