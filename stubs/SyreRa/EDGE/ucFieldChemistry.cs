// Stand-in for the host's field results control: the results (detail table) of the selected samples in a grid.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using SyreRa.EDGE.Data;
using SyreRa.EDGE.Forms;
using SyreRa.EDGE.Probes;
namespace SyreRa.EDGE
{
    public class ucFieldChemistry : UserControl
    {
        private readonly UltraGrid _grid = new UltraGrid { Dock = DockStyle.Fill };
        private readonly DataTableProxyMulti _proxy = new DataTableProxyMulti();
        public ucFieldChemistry() { Controls.Add(_grid); _proxy.AssignUltraGrid(_grid, null); _proxy.ShowColumnMaster_All(); }
        public bool DefaultDeleteAnswerIsYes { get; set; }
        public string FieldName_FieldParameter { get; set; }
        public string TableNameCalibration { get; set; }
        public string TableNameEquipment { get; set; }
        public string TableNameResult { get { return _proxy.TableNameMaster; } set { _proxy.TableNameMaster = value; } }
        public string TableNameSample { get; set; }
        public bool UnitLock { get; set; }
        public DataTableProxyMulti GetProxy() { return _proxy; }
        public void SetGridSamples(UltraGrid grid) { }
        public void FilterSamples(List<string> codes) { _proxy.FilterMasterTable_Master("sys_sample_code", codes.Cast<object>().ToList(), true); }
        public int GetRowCount() { return _proxy.Rows.Count; }
        public void Handler_AfterFormatOpened(object sender, EventArgsFormat e) { _proxy.Handler_AfterFormatOpened(sender, e); }
        public void Handler_BeforeEddOpened(object sender, EventArgsEdd e) { _proxy.Handler_BeforeEddOpened(sender, e); }
        public void Handler_AfterEddOpened(object sender, EventArgsEdd e) { _proxy.Handler_AfterEddOpened(sender, e); }
        public void Handler_AfterTabSelected(object sender, ITabForm tab, bool isSelf) { _proxy.Handler_AfterTabSelected(sender, tab, isSelf); }
        public bool IsValidToReceiveSensorData(ref string msg) { msg = _proxy.Rows.Count == 0 ? "No sample selected." : null; return _proxy.Rows.Count > 0; }
        public void DisplayData(ref UltraGrid grid, bool flag) { }
        public void MergeData(ref DataRow row, string col, object value) { row[col] = value ?? DBNull.Value; }
        public void ReceiveSensorData(ref SensorData sd) { }
        public void ReceiveSensorDataEntry(ref List<SensorDataEntry> sde) { }
    }
}
