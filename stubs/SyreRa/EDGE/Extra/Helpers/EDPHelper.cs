// Stand-in for the host's EDD row helpers: the latest record by a date column.
using System;
using System.Data;
using System.Linq;

namespace SyreRa.EDGE.Extra.Helpers
{
    public static class EDPHelper
    {
        private static DateTime When(DataRow r, string dateColumn)
        {
            DateTime d;
            return !r.IsNull(dateColumn) && DateTime.TryParse(r[dateColumn].ToString(), out d) ? d : DateTime.MinValue;
        }

        /// <summary>The location's row with the latest date (null if none).</summary>
        public static DataRow ReturnLatestRecord(DataTable table, string dateColumn, string sysLocCode)
        {
            return table.Rows.Cast<DataRow>()
                .Where(r => r.RowState != DataRowState.Deleted && r["sys_loc_code"].ToString() == sysLocCode && !r.IsNull(dateColumn))
                .OrderByDescending(r => When(r, dateColumn)).FirstOrDefault();
        }

        /// <summary>The row at index n of the rows by date, latest first (0 = latest, 1 = the one
        /// before it; null if fewer rows).</summary>
        public static DataRow ReturnLatestRecord(DataRow[] rows, string dateColumn, int n)
        {
            return rows.Where(r => !r.IsNull(dateColumn)).OrderByDescending(r => When(r, dateColumn)).Skip(n).FirstOrDefault();
        }
    }
}
