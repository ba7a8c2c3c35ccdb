// Stand-in for the Infragistics grid band: the columns of a grid (its DataGridView columns) or of a combo.
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGridBand
    {
        private readonly UltraGrid _grid;
        private readonly List<UltraGridColumn> _own = new List<UltraGridColumn>();
        public UltraGridBand(UltraGrid grid) { _grid = grid; SortedColumns = new SortedColumnsCollection(grid); }

        public ColumnsCollection Columns
        {
            get
            {
                if (_grid == null) return new ColumnsCollection(_own, () => { var c = new UltraGridColumn(new DataGridViewTextBoxColumn()); _own.Add(c); return c; });
                var table = _grid.DataSource as System.Data.DataTable;
                if (table != null)   // columns added to the table after it was bound
                    foreach (System.Data.DataColumn dc in table.Columns)
                        if (!_grid.Columns.Cast<DataGridViewColumn>().Any(c => c.DataPropertyName == dc.ColumnName))
                            _grid.Columns.Add(new DataGridViewTextBoxColumn { Name = dc.ColumnName, DataPropertyName = dc.ColumnName, HeaderText = dc.ColumnName });
                return new ColumnsCollection(_grid.Columns.Cast<DataGridViewColumn>().Select(_grid.Wrap).ToList(),
                    () => { var c = new DataGridViewTextBoxColumn(); _grid.Columns.Add(c); return _grid.Wrap(c); });
            }
        }

        public SortedColumnsCollection SortedColumns { get; private set; }
        /// <summary>
        /// Only stored here; in Infragistics true shows the band's rows as cards.
        /// </summary>
        public bool CardView { get; set; }

        /// <summary>Columns of a combo: one per property of the listed objects.</summary>
        internal void SetColumns(PropertyDescriptorCollection properties, bool hidden)
        {
            _own.Clear();
            if (properties == null) return;
            foreach (PropertyDescriptor p in properties)
                _own.Add(new UltraGridColumn(new DataGridViewTextBoxColumn { Name = p.Name, DataPropertyName = p.Name, Visible = !hidden }));
        }

        /// <summary>
        /// sizeHiddenColumns is ignored, and any type but None sizes the columns to the displayed
        /// cells; in Infragistics the type picks between visible rows and all rows of the band.
        /// </summary>
        public void PerformAutoResizeColumns(bool sizeHiddenColumns, PerformAutoSizeType type)
        {
            if (_grid != null && type != PerformAutoSizeType.None) _grid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.DisplayedCells);
        }
    }
}
