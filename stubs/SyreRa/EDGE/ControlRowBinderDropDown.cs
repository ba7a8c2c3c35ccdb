// Stand-in for the host's binder of a drop-down control to an EDD column.
using System.Windows.Forms;
using SyreRa.EDP;
namespace SyreRa.EDGE
{
    public class ControlRowBinderDropDown : ControlRowBinder
    {
        public ControlRowBinderDropDown(Control control, EddFormatDefinition edd, string tableName, string columnName, string caption) : base(control, edd, tableName, columnName, caption) { }
        public void AddConditionDropDown(string column, string value) { AddCondition(column, value); }
    }
}
