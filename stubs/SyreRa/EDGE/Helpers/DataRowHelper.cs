// Stand-in for the host's data row helpers.
using System;
using System.Data;
using System.Linq;
using Infragistics.Win.UltraWinGrid;
namespace SyreRa.EDGE.Helpers
{
    public static class DataRowHelper
    {
        /// <summary>The comparison of a filter expression with a value: "IS NULL" for empty, else "= 'value'".</summary>
        public static string GetEqualsString(string value)
        {
            return string.IsNullOrEmpty(value) ? "IS NULL" : "= '" + value.Replace("'", "''") + "'";
        }
        /// <summary>Hides a grid row of another task when the grid is task dependent.</summary>
        public static void ShowHideGridRow(UltraGridRow row, bool taskDependent, string taskCode, string taskColumn)
        {
            var v = row.ListObject as DataRowView;
            string col = v == null ? null : v.Row.Table.Columns.Cast<DataColumn>().Select(c => c.ColumnName).FirstOrDefault(c => c == taskColumn || c.EndsWith("|" + taskColumn));
            row.Hidden = taskDependent && col != null && !string.IsNullOrEmpty(taskCode) && Convert.ToString(v.Row[col]) != taskCode;
        }
    }
}
