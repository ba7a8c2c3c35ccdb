// Stand-in for the host's base class of a format info (FormatInfo): table/column names of the EQEDD formats, tab order, tasks.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using log4net;
using SyreRa.EDP;
namespace SyreRa.EDGE
{
    public class FormatInfoEQEDD
    {
        protected static readonly ILog _Log = LogManager.GetLogger(typeof(FormatInfoEQEDD));
        public static string TABLE_Task = "Task_v1";
        public static string TABLE_TaskSPM = "TaskSPM_v1";
        public static string TABLE_COC = "COC_v1";
        public static string TABLE_FieldResults = "FieldResults_v1";
        public static string TABLE_FieldSamples = "FieldSample_v1";
        public static string TABLE_Purge = "WaterLevel_Purge";
        public static string TABLE_WaterLevel = "WaterLevel_v1";
        public static string TABLE_Inspection = "LocationParameter_v1";
        public static string TABLE_Location = "Location_v1";
        public static string TABLE_DrillActivity = "DrillActivity_v1";
        public static string TABLE_ContractMagSPM = "ContractMagSPM_v1";
        public static string TABLE_Well = "Well_v1";
        public static string TABLE_WellConstruction = "WellConstruction_v1";
        public static string FIELD_LocationColKey = "sys_loc_code";
        public static string FIELD_LocationNameKey = "loc_name";
        public static string FIELD_FieldSampleCode = "sys_sample_code";

        /// <summary>The open format; set by the host when it creates the format info.</summary>
        public Format Format { get; set; }
        public virtual string[] GetTabOrder() { return new string[0]; }
        public virtual List<Task> GetTasks(bool includeSpmTasks) { return new List<Task>(); }
        public virtual void Handler_AfterFormatOpened(object sender, EventArgsFormat e) { }
        public virtual bool PrepareForSignAndSubmit(ref EddFormatDefinition edd, ref bool loadEDP) { return true; }
        public string GetTaskCodeKey() { return "task_code"; }
        public string GetSPMTaskColKey() { return "scheduled_task_code"; }
        public string GetLocationTableKey() { return TABLE_Location; }
        public string GetLocationColKey() { return FIELD_LocationColKey; }
        public string GetLocationName() { return FIELD_LocationNameKey; }

        private static IEnumerable<DataRow> DataRows(EddFormatDefinition edd, string table)
        {
            return edd.Tables.Contains(table) ? edd.Tables[table].Select().Where(r => !edd.IsCommentRow(r)) : Enumerable.Empty<DataRow>();
        }
        /// <summary>Adds to COC_Analysis_v1 the coc_analysis rows of the given COCs (all when null) it does not hold yet.</summary>
        protected static void CreateCOCAnalysisSection(EddFormatDefinition edd, List<string> cocs)
        {
            if (!edd.Tables.Contains("COC_Analysis_v1")) return;
            DataTable target = edd.Tables["COC_Analysis_v1"];
            foreach (DataRow r in DataRows(edd, "coc_analysis"))
            {
                if (cocs != null && !cocs.Contains(Convert.ToString(r["chain_of_custody"]).ToUpper())) continue;
                var cols = target.Columns.Cast<DataColumn>().Where(c => r.Table.Columns.Contains(c.ColumnName)).ToList();
                if (target.Select().Any(t => cols.All(c => Equals(t[c], r[c.ColumnName])))) continue;
                DataRow n = target.NewRow();
                foreach (DataColumn c in cols) n[c] = r[c.ColumnName];
                target.Rows.Add(n);
            }
        }
        /// <summary>Per sample and parameter (cas_rn), marks the latest field result (result_date) reportable ("Yes"), the others "No".</summary>
        protected static void MarkMostRecentResultAsReportable(FormatInfoEQEDD fi, EddFormatDefinition edd)
        {
            foreach (var g in DataRows(edd, TABLE_FieldResults).GroupBy(r => Convert.ToString(r["sys_sample_code"]) + "|" + Convert.ToString(r["cas_rn"])))
            {
                DataRow latest = g.OrderByDescending(r => r.IsNull("result_date") ? DateTime.MinValue : Convert.ToDateTime(r["result_date"])).First();
                foreach (DataRow r in g) r["reportable_result"] = r == latest ? "Yes" : "No";
            }
        }
        /// <summary>Adds a water level row (location, date, depth) for each depth-to-water field result (cas_rn "DTW") of a sample with a location.</summary>
        protected static void CopyDtwResultToWaterLevels(FormatInfoEQEDD fi, EddFormatDefinition edd)
        {
            if (!edd.Tables.Contains(TABLE_WaterLevel)) return;
            DataTable wl = edd.Tables[TABLE_WaterLevel];
            var samples = DataRows(edd, TABLE_FieldSamples).GroupBy(r => Convert.ToString(r[FIELD_FieldSampleCode])).ToDictionary(g => g.Key, g => g.First());
            foreach (DataRow r in DataRows(edd, TABLE_FieldResults).Where(r => string.Equals(Convert.ToString(r["cas_rn"]), "DTW", StringComparison.OrdinalIgnoreCase)))
            {
                DataRow sample;
                if (!samples.TryGetValue(Convert.ToString(r[FIELD_FieldSampleCode]), out sample)) continue;
                DataRow n = wl.NewRow();
                n[FIELD_LocationColKey] = sample[FIELD_LocationColKey];
                n["measurement_date"] = r["result_date"];
                n["water_level_depth"] = r["result_value"];
                wl.Rows.Add(n);
            }
        }
    }
}
