// Stand-in for the host's EDD table: a DataTable with load events (before/after a file is loaded
// into it), the file it came from, its group (msprop:Group) and row access by index; the host's key check as rows are typed.
using System.Data;
using System.Linq;

namespace SyreRa.EDP
{
    public class EddTable : DataTable
    {
        public delegate void DataLoadEventHandler(EddTable table);
        public event DataLoadEventHandler BeforeDataLoad;
        public event DataLoadEventHandler AfterDataLoad;

        public int _LineColumn = -1;
        public int _ErrorColumn = -1;
        public string Filename { get; set; }
        public string FileExtension { get; set; }

        public EddTable() { }
        public EddTable(string tableName) : base(tableName) { }

        public DataRow this[int index] { get { return Rows[index]; } }
        public bool IsCommentRow(DataRow row) { var edd = DataSet as EddFormatDefinition; return edd != null && edd.IsCommentRow(row); }
        public string Group { get { return ExtendedProperties["Group"] as string ?? string.Empty; } }

        public void InitializeLoad()
        {
            BeginLoadData();
            if (BeforeDataLoad != null) BeforeDataLoad(this);
        }

        public void FinalizeLoad()
        {
            EndLoadData();
            if (AfterDataLoad != null) AfterDataLoad(this);
        }

        /// <summary>Raises ColumnChanged for the row's current value of the column.</summary>
        public void OnColumnChanged(DataRow row, DataColumn column)
        {
            _handling++;
            try { OnColumnChanged(new DataColumnChangeEventArgs(row, column, row[column])); } finally { _handling--; }
        }

        // Column changes being handled: a value set while another change is handled (a code the format's
        // handler generates) or a change raised again is not a typed value.
        private static int _handling;

        protected override void OnColumnChanging(DataColumnChangeEventArgs e)
        {
            _handling++;
            try { base.OnColumnChanging(e); } finally { _handling--; }
        }

        /// <summary>Raises ColumnChanged; then a typed key value (the format's key, every value set) that another row
        /// of the table holds shows DuplicateEntryError, in the handler's text, on the cell.</summary>
        protected override void OnColumnChanged(DataColumnChangeEventArgs e)
        {
            bool typed = _handling == 0;
            _handling++;
            try { base.OnColumnChanged(e); } finally { _handling--; }
            var edd = DataSet as EddFormatDefinition;
            DataColumn[] key = PrimaryKey;
            if (!typed || edd == null || edd.CustomHandler == null || !key.Contains(e.Column)) return;
            if (key.All(c => e.Row[c].ToString() != "") && Rows.Cast<DataRow>().Any(r => r != e.Row && r.RowState != DataRowState.Deleted && key.All(c => Equals(r[c], e.Row[c]))))
                edd.CustomHandler.AddError(e.Row, e.Column, EddErrors.DuplicateEntryError);
            else edd.CustomHandler.RemoveError(e.Row, e.Column, EddErrors.DuplicateEntryError);
        }
    }
}
