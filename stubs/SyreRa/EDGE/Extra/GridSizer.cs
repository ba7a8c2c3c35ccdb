// Stand-in for the host's grid sizing helper: sizes every column of a grid to its content.
using Infragistics.Win.UltraWinGrid;

namespace SyreRa.EDGE.Extra.Helpers
{
    public class GridSizer
    {
        public static void AutoSizeGrid(UltraGrid grid)
        {
            grid.AutoResizeColumns(System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells);
        }
    }
}
