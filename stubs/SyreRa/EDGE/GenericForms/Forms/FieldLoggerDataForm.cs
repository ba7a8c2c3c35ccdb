// Stand-in for the host's field logger data tab (table field_logger_data).
using System.Data;
using SyreRa.EDGE.Data;
namespace SyreRa.EDGE.GenericForms.Forms
{
    public class FieldLoggerDataForm : TabGenericProxyMulti
    {
        public FieldLoggerDataForm() : base("field_logger_data", DataTableProxyMulti.SpmTables.None, "field_logger_data") { GetProxy.ShowColumnMaster_All(); }
    }
}
