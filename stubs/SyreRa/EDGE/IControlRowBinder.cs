// Stand-in for the host's binder of an input control to one column of EDD rows.
using System.Data;
using System.Windows.Forms;
using SyreRa.EDGE.Objects;
namespace SyreRa.EDGE
{
    public interface IControlRowBinder : IUserInputField
    {
        delegate void NoRowPresentForDataEntryEventHandler(ref IControlRowBinder sender, string value);
        event NoRowPresentForDataEntryEventHandler NoRowPresentForDataEntry;
        string TableName { get; }
        string ColumnName { get; }
        bool Enabled { get; set; }
        bool IgnoreControlEvents { get; set; }
        DataRow GetRow();
        void Reset();
        void PopulateRow(ref DataRow row);
        void DisplayRows(ref DataRow[] rows);
        void AddNewRowValue(string column, object value);
    }
}
