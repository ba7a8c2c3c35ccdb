// Stand-in for the host's SPM (scheduled sample) helper: field samples and scheduled samples of a location.
using System.Collections.Generic;
using System.Data;
using System.Linq;
using SyreRa.EDP;
namespace SyreRa.EDGE.Helpers
{
    public static class SPMHelper
    {
        public const string TABLE_Sample = "FieldSample_v1", TABLE_SampleSpm = "SampleSPM_v1", COLUMN_Sample = "sys_sample_code";

        /// <summary>The sample last linked to its SPM chain of custody (null: none).</summary>
        public static DataRow LinkedSample { get; private set; }

        private static IEnumerable<DataRow> Rows(EddFormatDefinition edd, string table)
        {
            return edd.Tables.Contains(table) ? edd.Tables[table].Rows.Cast<DataRow>().Where(r => r.RowState != DataRowState.Deleted) : Enumerable.Empty<DataRow>();
        }

        /// <summary>The location's field samples (false) and its scheduled samples not yet sampled (true).</summary>
        public static Dictionary<DataRow, bool> GetSampleAndSPMRows(Format format, string locationColumn, string locationValue)
        {
            var result = new Dictionary<DataRow, bool>();
            foreach (var row in Rows(format.Edd, TABLE_Sample).Where(r => Equals(r[locationColumn] as string, locationValue))) result[row] = false;
            var sampled = new HashSet<string>(result.Keys.Select(r => r[COLUMN_Sample] as string));
            foreach (var row in Rows(format.Edd, TABLE_SampleSpm).Where(r => r.Table.Columns.Contains(locationColumn) && Equals(r[locationColumn] as string, locationValue) && !sampled.Contains(r[COLUMN_Sample] as string)))
                result[row] = true;
            return result;
        }

        /// <summary>A new field sample with the scheduled sample's values (same-named or mapped columns).</summary>
        public static DataRow CreateSampleRowFromSPM(DataRow spmRow, Format format, Dictionary<string, string> mapping)
        {
            var table = format.Edd.Tables[TABLE_Sample];
            var row = table.NewRow();
            foreach (DataColumn c in spmRow.Table.Columns)
            {
                string target;
                if (mapping == null || !mapping.TryGetValue(c.ColumnName, out target)) target = c.ColumnName;
                if (table.Columns.Contains(target) && !spmRow.IsNull(c)) row[target] = spmRow[c];
            }
            table.Rows.Add(row);
            return row;
        }

        public static void LinkSampleToSPMCOC(Format format, DataRow sampleRow) { LinkedSample = sampleRow; }

        public static bool CheckSPMSampleRow(EddFormatDefinition edd, string sysSampleCode)
        {
            return Rows(edd, TABLE_SampleSpm).Any(r => Equals(r[COLUMN_Sample] as string, sysSampleCode));
        }
    }
}
