// Stand-in for the host's equipment calibration tab: the calibration table of the equipment.
using System.Data;
using SyreRa.EDGE.Data;
namespace SyreRa.EDGE.GenericForms.Forms
{
    public class TabGenericCalibration : TabGenericProxyMulti
    {
        public TabGenericCalibration(string equipmentTable, string calibrationTable, string notesTable, string tabName) : base(calibrationTable, DataTableProxyMulti.SpmTables.None, tabName) { GetProxy.ShowColumnMaster_All(); }
    }
}
