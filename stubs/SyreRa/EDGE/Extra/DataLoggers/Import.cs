// Stand-in for the host's data logger importers: each device's export (delimited text, first
// line the column names) is loaded into the format's logger table.
using System.Data;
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

        private const string FieldLoggerData = "field_logger_data";

        private static bool Load(string filename, EddFormatDefinition efd, string tableName)
        {
            EddTable table = efd.GetTable(tableName);
            return table != null && TextFile.LoadFile(filename, table);
        }

        public static bool ImportHoribaU(string filename, EddFormatDefinition efd) { return Load(filename, efd, FieldLoggerData); }
        public static bool ImportHydrolabMS5(string filename, EddFormatDefinition efd) { return Load(filename, efd, FieldLoggerData); }
        public static bool ImportYSIProPlus(string filename, EddFormatDefinition efd) { return Load(filename, efd, FieldLoggerData); }
        public static bool ImportYSI556(string filename, EddFormatDefinition efd) { return Load(filename, efd, FieldLoggerData); }
        public static bool ImportYSI6600v2(string filename, EddFormatDefinition efd) { return Load(filename, efd, FieldLoggerData); }
        public static bool ImportYSI6920(string filename, EddFormatDefinition efd) { return Load(filename, efd, FieldLoggerData); }
        public static bool ImportYSI6820(string filename, EddFormatDefinition efd) { return Load(filename, efd, FieldLoggerData); }
        public static bool ImportYSIEXO1(string filename, EddFormatDefinition efd) { return Load(filename, efd, FieldLoggerData); }
        public static bool ImportSmarTrollMP(string filename, EddFormatDefinition efd) { return Load(filename, efd, FieldLoggerData); }
        public static bool ImportLevelTroll500(string filename, EddFormatDefinition efd) { return Load(filename, efd, FieldLoggerData); }
        public static bool ImportLevelTroll200(string filename, EddFormatDefinition efd) { return Load(filename, efd, FieldLoggerData); }
        public static bool ImportLevelTroll(string filename, EddFormatDefinition efd, string tableName) { return Load(filename, efd, tableName); }
        public static bool ImportGeneric(string filename, EddFormatDefinition efd, string tableName) { return Load(filename, efd, tableName); }
        public static bool ImportTOA5(string filename, EddFormatDefinition efd, string tableName) { return Load(filename, efd, tableName); }
        public static bool ImportDiver(string filename, EddFormatDefinition efd, string tableName) { return Load(filename, efd, tableName); }
        public static bool ImportSolinstlogger(string filename, EddFormatDefinition efd, string tableName) { return Load(filename, efd, tableName); }
        public static bool ImportSolinstBarologger(string filename, EddFormatDefinition efd, string tableName) { return Load(filename, efd, tableName); }

        /// <summary>Loads the GA2000 export; new rows get the task code (when the table has one).</summary>
        public static GA2000Result ImportGA2000(string filename, EddFormatDefinition efd, string tableName, string taskCode)
        {
            var res = new GA2000Result();
            EddTable table = efd.GetTable(tableName);
            if (table == null) return res;
            int before = table.Rows.Count;
            res.ImportResult = TextFile.LoadFile(filename, table);
            if (table.Columns.Contains("task_code") && !string.IsNullOrEmpty(taskCode))
                for (int i = before; i < table.Rows.Count; i++) table.Rows[i]["task_code"] = taskCode;
            return res;
        }
    }
}
