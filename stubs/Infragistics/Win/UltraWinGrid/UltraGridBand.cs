// Stand-in for the Infragistics grid band: the grid's columns.
namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGridBand
    {
        private readonly UltraGrid _grid;
        public UltraGridBand(UltraGrid grid) { _grid = grid; }
        public ColumnsCollection Columns { get { return new ColumnsCollection(_grid); } }
    }
}
