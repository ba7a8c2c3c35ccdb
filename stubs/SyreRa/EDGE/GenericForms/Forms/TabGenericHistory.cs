// Stand-in for the host's history tab: the rows of a table, newest first.
using SyreRa.EDGE.Data;
namespace SyreRa.EDGE.GenericForms.Forms
{
    public class TabGenericHistory : TabGenericProxyMulti
    {
        private string _dateColumn;
        public TabGenericHistory(string tabName, string kind) : base(null, DataTableProxyMulti.SpmTables.None, tabName) { GetProxy.ShowColumnMaster_All(); }
        /// <summary>Shows the table's date and value columns, newest first.</summary>
        public void ShowCurrentData(string table, string dateColumn, string valueColumn)
        {
            GetProxy.TableNameMaster = table; _dateColumn = dateColumn;
            GetProxy.ShowColumnMaster("sys_loc_code", typeof(string), "Location");
            GetProxy.ShowColumnMaster(dateColumn, typeof(System.DateTime), dateColumn);
            GetProxy.ShowColumnMaster(valueColumn, typeof(decimal), valueColumn);
        }
        public override void Handler_AfterEddOpen(object sender, EventArgsEdd e)
        {
            base.Handler_AfterEddOpen(sender, e);
            if (_dateColumn != null) Grid.DisplayLayout.Bands[0].SortedColumns.Add(GetProxy.GetColumnNameMasterFromEDD(_dateColumn), true);
        }
    }
}
