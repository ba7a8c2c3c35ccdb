// Stand-in for the Infragistics grid cell: a DataGridView cell with a style and a value list.
using System;
using System.Windows.Forms;
namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGridCell
    {
        internal UltraGridCell(DataGridViewCell cell) { GridCell = cell; }
        internal DataGridViewCell GridCell { get; private set; }
        public UltraGridColumn Column { get { return new UltraGridColumn(GridCell.OwningColumn); } }
        public UltraGridRow Row { get { return new UltraGridRow(GridCell.OwningRow); } }
        public string Text { get { return Convert.ToString(GridCell.FormattedValue); } }
        public object Value { get { return GridCell.Value; } set { GridCell.Value = value; } }
        public ColumnStyle Style { get; set; }
        public object ValueList { get { return GridCell.Tag; } set { GridCell.Tag = value; } }
        public object ValueListResolved { get { return ValueList; } }
    }
}
