// Stand-in for the host grid's cell event arguments as the format's handler reads them late-bound
// (e.Cell.Row.ListObject, e.Cell.Row.Cells("col"), e.Cell.Column.Key, e.Cell.Value), built from a
// DataGridView cell, and for the host's EDP checker handed with them (edp.AfterCellUpdate(sender,
// cell): the cell's checks run again, as the table's ColumnChanged for its current value).
using System.Data;
using System.Windows.Forms;
using SyreRa.EDP;

namespace SyreRa.EDGE.Forms
{
    public class GridCellEventArgs
    {
        public GridCell Cell { get; private set; }

        public GridCellEventArgs(DataGridView grid, int rowIndex, int columnIndex)
        {
            Cell = new GridCell(new GridRow(grid, rowIndex), grid.Columns[columnIndex].DataPropertyName);
        }

        public class GridRow
        {
            private readonly DataGridView _grid;
            private readonly int _index;
            public GridRow(DataGridView grid, int index) { _grid = grid; _index = index; }
            public DataRowView ListObject { get { return (DataRowView)_grid.Rows[_index].DataBoundItem; } }
            public GridCells Cells { get { return new GridCells(this); } }
        }

        public class GridCells
        {
            private readonly GridRow _row;
            public GridCells(GridRow row) { _row = row; }
            public GridCell this[string key] { get { return new GridCell(_row, key); } }
        }

        public class GridColumn { public string Key { get; set; } }

        public class GridCell
        {
            public GridRow Row { get; private set; }
            public GridColumn Column { get; private set; }
            public GridCell(GridRow row, string key) { Row = row; Column = new GridColumn { Key = key }; }
            public object Value
            {
                get { return Row.ListObject[Column.Key]; }
                set { Row.ListObject[Column.Key] = value; }
            }
        }

        public class Edp
        {
            public void AfterCellUpdate(object sender, GridCell cell)
            {
                DataRow row = cell.Row.ListObject.Row;
                ((EddTable)row.Table).OnColumnChanged(row, row.Table.Columns[cell.Column.Key]);
            }
        }
    }
}
