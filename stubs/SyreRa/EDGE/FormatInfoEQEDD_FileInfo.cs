// Stand-in for the host's file-attachment rows (Files_v1) of EDD rows.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using SyreRa.EDP;
namespace SyreRa.EDGE
{
    public static class FormatInfoEQEDD_FileInfo
    {
        private static string PlaceCode(DataRow eddRow, FormatInfoEQEDD fi)
        {
            string key = eddRow.Table.Columns.Contains(fi.GetLocationColKey()) ? fi.GetLocationColKey() : eddRow.Table.PrimaryKey.Select(c => c.ColumnName).FirstOrDefault();
            return key == null ? null : Convert.ToString(eddRow[key]);
        }
        /// <summary>The file rows whose place type is the row's table and place code the row's key.</summary>
        public static DataRow[] GetFileRows(DataRow eddRow, DataRow infoRow, FormatInfoEQEDD fi, IFormatInfoFile fif, string placeType, string placeCode, string placeSubCode)
        {
            DataTable files = fi.Format.Edd.Tables[fif.GetTableFile()];
            if (files == null || eddRow == null) return new DataRow[0];
            string code = PlaceCode(eddRow, fi);
            return files.Select().Where(r => r.RowState != DataRowState.Deleted && Convert.ToString(r[placeType]) == eddRow.Table.TableName && Convert.ToString(r[placeCode]) == code).ToArray();
        }
        public static DataRow AddFileRow(DataRow eddRow, DataRow infoRow, FormatInfoEQEDD fi, IFormatInfoFile fif, string placeType, string placeCode, string placeSubCode)
        {
            DataTable files = fi.Format.Edd.Tables[fif.GetTableFile()];
            DataRow r = files.NewRow();
            r[placeType] = eddRow.Table.TableName;
            r[placeCode] = PlaceCode(eddRow, fi);
            if (infoRow != null && infoRow.Table.Columns.Contains("place_subcode")) r[placeSubCode] = infoRow["place_subcode"];
            files.Rows.Add(r);
            return r;
        }
        /// <summary>Each EDD row with attached files, with those file rows.</summary>
        public static Dictionary<DataRow, List<DataRow>> GetParentRowDictionary(EddFormatDefinition edd, FormatInfoEQEDD fi)
        {
            var dict = new Dictionary<DataRow, List<DataRow>>();
            var fif = fi as IFormatInfoFile;
            if (fif == null || !edd.Tables.Contains(fif.GetTableFile())) return dict;
            foreach (DataRow file in edd.Tables[fif.GetTableFile()].Select())
            {
                DataTable parent = edd.Tables[Convert.ToString(file["place_type"])];
                if (parent == null) continue;
                string key = parent.Columns.Contains(fi.GetLocationColKey()) ? fi.GetLocationColKey() : null;
                if (key == null) continue;
                foreach (DataRow p in parent.Select().Where(r => Convert.ToString(r[key]) == Convert.ToString(file["place_code"])))
                {
                    if (!dict.ContainsKey(p)) dict[p] = new List<DataRow>();
                    dict[p].Add(file);
                }
            }
            return dict;
        }
        /// <summary>Deletes the file rows whose parent rows were deleted.</summary>
        public static void DeleteOrhpanFileRows(Dictionary<DataRow, List<DataRow>> dict)
        {
            foreach (var pair in dict)
                if (pair.Key.RowState == DataRowState.Deleted || pair.Key.RowState == DataRowState.Detached)
                    foreach (DataRow f in pair.Value) if (f.RowState != DataRowState.Deleted) f.Delete();
        }
    }
}
