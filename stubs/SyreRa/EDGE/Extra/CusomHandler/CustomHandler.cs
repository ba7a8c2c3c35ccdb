// Stand-in for the host's shared field checks: stabilization of repeated field readings (the
// last three readings of a parameter at a location within 10% of each other) and the SPM sample
// date check (a readable date, not in the future).
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using SyreRa.EDP;

namespace SyreRa.EDGE.Extra.CusomHandler
{
    public static class CustomHandler
    {
        public const string NotStabilized = "Readings not stabilized";

        private static IEnumerable<DataRow> Series(DataTable results, string sysLocCode, object casRn)
        {
            return results.Rows.Cast<DataRow>().Where(r => r.RowState != DataRowState.Deleted &&
                r["sys_loc_code"].ToString() == sysLocCode && r["cas_rn"].Equals(casRn)).OrderBy(r => r["result_date"] as IComparable ?? DateTime.MinValue);
        }

        /// <summary>Marks the latest reading of the row's parameter at its location as not stabilized
        /// unless the last three readings are within 10%; returns the rows whose mark changed.</summary>
        public static List<DataRow> ApplyStabilization(EddCustomHandler handler, DataRow changeRow, EddFormatDefinition efd,
            string primaryOrSecondary, string facilityCode)
        {
            var changed = new List<DataRow>();
            DataTable results = changeRow.Table;
            if (!results.Columns.Contains("cas_rn") || !results.Columns.Contains("result_value")) return changed;
            var series = Series(results, changeRow["sys_loc_code"].ToString(), changeRow["cas_rn"]).ToList();
            if (series.Count < 3) return changed;
            var last = series.Skip(series.Count - 3).ToList();
            double v;
            var values = last.Select(r => double.TryParse(r["result_value"].ToString(), out v) ? v : double.NaN).ToList();
            bool stable = values.All(x => !double.IsNaN(x)) &&
                values.Zip(values.Skip(1), (a, b) => Math.Abs(b - a) <= Math.Abs(a) * 0.1).All(ok => ok);
            DataRow latest = last[2];
            string was = latest.GetColumnError("result_value");
            latest.SetColumnError("result_value", stable ? (was == NotStabilized ? "" : was) : NotStabilized);
            if (latest.GetColumnError("result_value") != was) changed.Add(latest);
            return changed;
        }

        /// <summary>Applies stabilization to every parameter read at the location.</summary>
        public static void RereshStabilization(EddCustomHandler handler, EddFormatDefinition efd, string facilityCode,
            string sys_loc_code, string primaryOrSecondary, bool flag)
        {
            DataTable results = efd.Tables["FieldResults_v1"];
            if (results == null || !results.Columns.Contains("cas_rn")) return;
            foreach (var g in results.Rows.Cast<DataRow>().Where(r => r.RowState != DataRowState.Deleted &&
                r["sys_loc_code"].ToString() == sys_loc_code).GroupBy(r => r["cas_rn"].ToString()))
                ApplyStabilization(handler, g.Last(), efd, primaryOrSecondary, facilityCode);
        }

        /// <summary>True when the row's sample_date is a readable date not later than now.</summary>
        public static bool SPMDateCheck(EddFormatDefinition efd, DataRow row)
        {
            DateTime d;
            return !row.IsNull("sample_date") && DateTime.TryParse(row["sample_date"].ToString(), out d) && d <= DateTime.Now;
        }
    }
}
