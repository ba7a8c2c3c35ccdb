// Stand-in for the host's grid helpers.
using System.Collections.Generic;
using System.Linq;
using Infragistics.Win.UltraWinGrid;
namespace SyreRa.EDGE.Helpers
{
    public static class UltraGridHelper
    {
        public static List<UltraGridRow> GetSelectedRowsUltra(UltraGrid grid)
        {
            return grid.Rows.Where(r => r.Selected).ToList();
        }
    }
}
