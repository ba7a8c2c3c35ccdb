// Stand-in for the host's data logger importers: each device's export (comma-delimited, first
// line the column names) is loaded into the format's logger table. Where that table has a header
// table (<table>_Header), the file gets a header row naming the logger, and its rows that header_id.
using System.Data;
using System.Linq;
using SyreRa.EDP;
using SyreRa.EDP.IO;

namespace SyreRa.EDGE.Extra.DataLoggers
{
    public static class Import
    {
        public struct GA2000Result
        {
            public bool ImportResult;
            public bool NewUnitSet;
            public bool OldUnitExists;
        }

        private const string Field = "field_logger_data", Live = "Live_Logger_Data";

        private static bool Load(string filename, EddFormatDefinition efd, string tableName, string logger)
        {
            EddTable table = efd.GetTable(tableName), header = efd.GetTable(tableName + "_Header");
            int before = table == null ? 0 : table.Rows.Count;
            if (table == null || !TextFile.LoadFile(filename, table, ',', '"')) return false;
            if (header == null || !table.Columns.Contains("header_id")) return true;
            string id = (header.Rows.Count + 1).ToString();
            DataRow h = header.NewRow();
            h["header_id"] = id;
            h["logger"] = logger;
            header.Rows.Add(h);
            foreach (DataRow row in table.Rows.Cast<DataRow>().Skip(before).Where(r => r.IsNull("header_id"))) row["header_id"] = id;
            return true;
        }

        public static bool ImportHoribaU(string filename, EddFormatDefinition efd) { return Load(filename, efd, Field, "Horiba_U"); }
        public static bool ImportHydrolabMS5(string filename, EddFormatDefinition efd) { return Load(filename, efd, Field, "Hydrolab_MS5"); }
        public static bool ImportYSIProPlus(string filename, EddFormatDefinition efd) { return Load(filename, efd, Field, "YSI_ProPlus"); }
        public static bool ImportYSI556(string filename, EddFormatDefinition efd) { return Load(filename, efd, Field, "YSI_556"); }
        public static bool ImportYSI6600v2(string filename, EddFormatDefinition efd) { return Load(filename, efd, Field, "YSI_6600V2"); }
        public static bool ImportYSI6920(string filename, EddFormatDefinition efd) { return Load(filename, efd, Field, "YSI_6920"); }
        public static bool ImportYSI6820(string filename, EddFormatDefinition efd) { return Load(filename, efd, Field, "YSI_6820"); }
        public static bool ImportYSIEXO1(string filename, EddFormatDefinition efd) { return Load(filename, efd, Field, "YSI_EXO1"); }
        public static bool ImportSmarTrollMP(string filename, EddFormatDefinition efd) { return Load(filename, efd, Field, "In-Situ_SmarTroll"); }
        public static bool ImportLevelTroll500(string filename, EddFormatDefinition efd) { return Load(filename, efd, Live, "In-Situ_Level500"); }
        public static bool ImportLevelTroll200(string filename, EddFormatDefinition efd) { return Load(filename, efd, Live, "In-Situ_Troll200"); }
        public static bool ImportLevelTroll(string filename, EddFormatDefinition efd, string tableName) { return Load(filename, efd, tableName, "In-Situ_LevelTroll"); }
        public static bool ImportGeneric(string filename, EddFormatDefinition efd, string tableName) { return Load(filename, efd, tableName, "Generic"); }
        public static bool ImportTOA5(string filename, EddFormatDefinition efd, string tableName) { return Load(filename, efd, tableName, "CSI_TOA5"); }
        public static bool ImportDiver(string filename, EddFormatDefinition efd, string tableName) { return Load(filename, efd, tableName, "Van-Essen_Mini_Diver"); }
        public static bool ImportSolinstlogger(string filename, EddFormatDefinition efd, string tableName) { return Load(filename, efd, tableName, "Solinst_Levelogger_Gold"); }
        public static bool ImportSolinstBarologger(string filename, EddFormatDefinition efd, string tableName) { return Load(filename, efd, tableName, "Solinst_Barologger"); }

        /// <summary>Loads the GA2000 export; its data rows get the task code (when the table has one).
        /// A unit row (sys_loc_code = comment indicator + "Unit_Row") is merged into the one the table
        /// holds: the file's units set, the table's kept where the file has none.</summary>
        public static GA2000Result ImportGA2000(string filename, EddFormatDefinition efd, string tableName, string taskCode)
        {
            var res = new GA2000Result();
            EddTable table = efd.GetTable(tableName);
            if (table == null) return res;
            string unitRow = efd.CommentIndicator[0] + "Unit_Row";
            DataRow old = table.Select("sys_loc_code = '" + unitRow + "'").FirstOrDefault();
            int before = table.Rows.Count;
            res.ImportResult = TextFile.LoadFile(filename, table, ',', '"');
            var rows = table.Rows.Cast<DataRow>().Skip(before).ToList();
            DataRow units = rows.FirstOrDefault(r => r["sys_loc_code"].ToString() == unitRow);
            if (old != null && units != null)
            {
                foreach (DataColumn c in table.Columns)
                    if (!units.IsNull(c)) { res.NewUnitSet |= old.IsNull(c); old[c] = units[c]; }
                    else res.OldUnitExists |= !old.IsNull(c);
                table.Rows.Remove(units);
            }
            if (table.Columns.Contains("task_code") && !string.IsNullOrEmpty(taskCode))
                foreach (DataRow r in rows.Where(r => r != units && !efd.IsCommentRow(r))) r["task_code"] = taskCode;
            return res;
        }
    }
}
