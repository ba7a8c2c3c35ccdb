// Stand-in for the host's EDD table: a DataTable with load events (before/after a file is loaded
// into it), the file it came from, its group (msprop:Group) and row access by index.
using System.Data;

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
            OnColumnChanged(new DataColumnChangeEventArgs(row, column, row[column]));
        }
    }
}
