// Stand-in for the host's base of a format's custom data handler: the members handlers override
// and the error marking they call (errors shown as the row's cell/row error text).
using System;
using System.Data;

namespace SyreRa.EDP
{
    public class EddCustomHandler
    {
        protected EddError _Err;
        public virtual EddError Err { get { return _Err; } set { _Err = value; } }
        public string[] CommentIndicator { get; set; }

        public virtual void AddDataHandlers(ref EddFormatDefinition Efd) { }
        public virtual string ErrorMessage(EddErrors err) { return err.ToString(); }
        public virtual string edpSubmit_Url { get { return null; } }
        /// <summary>The client of the submit web service at the URL.</summary>
        public virtual SyreRa.enterprise.syrera.com.edpSubmit CreateEDPSubmit(string url) { return new SyreRa.enterprise.syrera.com.edpSubmit(url); }
        public virtual void Grid_AfterCellUpdate(object sender, object e, object edp) { }
        public virtual void Grid_ClickCellButton(object sender, object e, object edp) { }
        public virtual bool Open(string filename, ref EddFormatDefinition Efd, string tablename = "") { return false; }
        public virtual string PopulatePreSamplingEdd(EddFormatDefinition Efd, EddPackage Pkg, string TaskCode, string FieldOrLab) { return null; }
        public virtual string RemapCode(string sourceColumn, DataRow eddRow, string targetColumn, DataRow targetRow) { return null; }

        private string Text(EddErrors err)
        {
            if (Err != null && Err.GetStatus(err) == EddError.ErrorStatus.Disabled) return null;
            string text = ErrorMessage(err);
            return Err != null && Err.GetStatus(err) == EddError.ErrorStatus.Warning ? "Warning: " + text : text;
        }

        public void AddError(DataRow row, DataColumn column, EddErrors err)
        {
            string text = Text(err);
            if (text != null) row.SetColumnError(column, text);
        }

        public void AddError(DataRow row, EddErrors err)
        {
            string text = Text(err);
            if (text != null) row.RowError = text;
        }

        public void RemoveError(DataRow row, DataColumn column, EddErrors err)
        {
            string text = Text(err);
            if (text != null && row.GetColumnError(column) == text) row.SetColumnError(column, "");
        }

        /// <summary>The sample_id of the eddRow's sys_sample_code in the target's sample table.</summary>
        public int GetSampleId(DataRow eddRow, DataRow targetRow)
        {
            DataTable samples = targetRow.Table.DataSet != null ? targetRow.Table.DataSet.Tables["dt_sample"] : null;
            if (samples == null || !eddRow.Table.Columns.Contains("sys_sample_code")) return -1;
            DataRow[] rows = samples.Select("sys_sample_code = '" + eddRow["sys_sample_code"].ToString().Replace("'", "''") + "'");
            return rows.Length > 0 ? Convert.ToInt32(rows[0]["sample_id"]) : -1;
        }

        /// <summary>The value mapped through the remap named by RemapCode (rt_remap_detail of the
        /// target's DataSet); the value itself when there is no such remap.</summary>
        public object Remap(object value, string sourceColumn, DataRow eddRow, string targetColumn, DataRow targetRow)
        {
            string code = RemapCode(sourceColumn, eddRow, targetColumn, targetRow);
            DataTable remaps = targetRow.Table.DataSet != null ? targetRow.Table.DataSet.Tables["rt_remap_detail"] : null;
            if (code == null || remaps == null || value == null || value is DBNull) return value;
            DataRow[] rows = remaps.Select("remap_code = '" + code.Replace("'", "''") + "' and external_field = '" +
                sourceColumn.Replace("'", "''") + "' and external_value = '" + value.ToString().Replace("'", "''") + "'");
            return rows.Length > 0 ? rows[0]["internal_value"] : value;
        }
    }
}
