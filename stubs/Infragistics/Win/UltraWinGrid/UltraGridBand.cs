// Stand-in for the Infragistics grid band: columns, sorting and card view of the grid.
namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGridBand
    {
        private readonly UltraGrid _grid;
        internal UltraGridBand(UltraGrid grid) { _grid = grid; Columns = new ColumnsCollection(grid); SortedColumns = new SortedColumnsCollection(grid); }
        public ColumnsCollection Columns { get; private set; }
        public SortedColumnsCollection SortedColumns { get; private set; }
        public bool CardView { get; set; }
    }
}
