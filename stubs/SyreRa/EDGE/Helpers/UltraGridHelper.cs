// Stand-in for the host's grid helper.
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
namespace SyreRa.EDGE.Helpers
{
    public static class UltraGridHelper
    {
        /// <summary>The data rows behind the selected grid rows.</summary>
        public static List<DataRow> GetSelectedRowsData(ref UltraGrid grid)
        {
            return grid.SelectedRows.Cast<DataGridViewRow>().Select(r => r.DataBoundItem as DataRowView).Where(v => v != null).Select(v => v.Row).ToList();
        }
        public static List<UltraGridRow> GetSelectedRowsUltra(UltraGrid grid)
        {
            return grid.Rows.Where(r => r.Selected).ToList();
        }
    }
}
