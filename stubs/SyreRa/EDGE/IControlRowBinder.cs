// Stand-in for the host's binder of an input control to one column of EDD rows.
using System.Data;
using System.Windows.Forms;
namespace SyreRa.EDGE
{
    public interface IControlRowBinder
    {
        delegate void NoRowPresentForDataEntryEventHandler(ref IControlRowBinder sender, string value);
        Control Control { get; }
        void PopulateRow(ref DataRow row);
        void DisplayRows(ref DataRow[] rows);
    }
}
