// Stand-in for the host's chain-of-custody manager.
using System.Data;
using System.Linq;
namespace SyreRa.EDGE.Extra.COC
{
    public static class ControllerManageCOCs
    {
        /// <summary>Fills the new COC's empty cells from the latest other COC of its table.</summary>
        public static void FillCOCFromHistory(ref DataRow coc)
        {
            var row = coc;
            var last = row.Table.Rows.Cast<DataRow>().LastOrDefault(r => r != row && r.RowState != DataRowState.Deleted);
            if (last == null) return;
            foreach (DataColumn c in row.Table.Columns)
                if (row.IsNull(c) && !last.IsNull(c) && c.ColumnName != "chain_of_custody") row[c] = last[c];
        }
    }
}
