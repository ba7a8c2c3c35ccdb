// Stand-in for the host's equipment tab (table Equipment_v1).
using System.Data;
using SyreRa.EDGE.Data;
namespace SyreRa.EDGE.GenericForms.Forms
{
    public class EquipmentDataForm : TabGenericProxyMulti
    {
        public EquipmentDataForm() : base("Equipment_v1", DataTableProxyMulti.SpmTables.None, "Equipment_v1") { GetProxy.ShowColumnMaster_All(); }
    }
}
