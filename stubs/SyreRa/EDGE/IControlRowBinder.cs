// Stand-in for the host's binder of a control to one column of an EDD row.
using System.Data;
namespace SyreRa.EDGE
{
    public interface IControlRowBinder : IUserInputField
    {
        event NoRowPresentForDataEntryEventHandler NoRowPresentForDataEntry;
        DataRow GetRow { get; }
        string TableName { get; }
        string ColumnName { get; }
        bool Enabled { get; set; }
        bool IgnoreControlEvents { get; set; }
        void Reset();
        void PopulateRow(DataRow row);
        void DisplayRows(DataRow[] rows);
        void AddNewRowValue(string column, object value);
    }
}
