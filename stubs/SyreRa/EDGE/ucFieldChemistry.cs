// Stand-in for the host's field chemistry control: a grid of the field results of the chosen samples, over a master/detail proxy.
using System;
using System.Collections.Generic;
using System.Data;
using SyreRa.EDGE.Forms;
using SyreRa.EDGE.Probes;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using SyreRa.EDGE.Data;
namespace SyreRa.EDGE
{
    public class ucFieldChemistry : UserControl
    {
        private UltraGrid _grid = new UltraGrid { Dock = DockStyle.Fill, AllowUserToAddRows = false };
        private readonly DataTableProxyMulti _proxy = new DataTableProxyMulti();

        public ucFieldChemistry()
        {
            Controls.Add(_grid);
            _proxy.AddMappingMaster("sys_sample_code", "sys_sample_code");
            Form form = null;
            _proxy.AssignUltraGrid(ref _grid, ref form);
        }

        public string TableNameSample { get { return _proxy.TableNameMaster; } set { _proxy.TableNameMaster = value; } }
        public string TableNameResult { get { return _proxy.TableNameDetail; } set { _proxy.TableNameDetail = value; } }
        public string TableNameCalibration { get { return _proxy.TableNameCalibration; } set { _proxy.TableNameCalibration = value; } }
        public string TableNameEquipment { get { return _proxy.TableNameEquipment; } set { _proxy.TableNameEquipment = value; } }
        public string FieldName_FieldParameter { get { return _proxy.EddField_FieldParameter; } set { _proxy.EddField_FieldParameter = value; } }
        public bool UnitLock { get { return _proxy.UnitLock; } set { _proxy.UnitLock = value; } }
        public bool DefaultDeleteAnswerIsYes { get { return _proxy.DefaultDeleteAnswerIsYes; } set { _proxy.DefaultDeleteAnswerIsYes = value; } }

        public DataTableProxyMulti GetProxy() { return _proxy; }
        private UltraGrid _samples;
        public void SetGridSamples(UltraGrid grid) { _samples = grid; }
        public int GetRowCount() { return _proxy.Rows.Count; }
        public void Handler_AfterTabSelected(object sender, ITabForm tab, bool isSelf) { _proxy.Handler_AfterTabSelected(sender, tab, isSelf); }
        public bool IsValidToReceiveSensorData(ref string msg) { msg = _proxy.Rows.Count == 0 ? "No sample selected." : null; return _proxy.Rows.Count > 0; }
        public void DisplayData(ref UltraGrid grid, bool flag) { }
        public void MergeData(ref DataRow row, string col, object value) { row[col] = value ?? DBNull.Value; }
        public void ReceiveSensorData(ref SensorData sd) { var entries = sd.Entries; ReceiveSensorDataEntry(ref entries); }

        /// <summary>A device's readings: one field result per reading (parameter, value, unit, the entry's time), a result
        /// row of the sample selected (else active) in the samples grid; with no sample there, results without a sample.</summary>
        public void ReceiveSensorDataEntry(ref List<SensorDataEntry> sde)
        {
            var edd = Main.GetInstance().Edd;
            if (edd == null || !edd.Tables.Contains(TableNameResult)) return;
            var samples = new List<DataRow> { SelectedSample() };
            foreach (var entry in sde)
                foreach (var reading in entry.Readings)
                {
                    DataRow result = samples[0] != null ? _proxy.AddRows(ref samples, null, entry.Model.modelName, true)[0] : edd.Tables[TableNameResult].Rows.Add();
                    result[FieldName_FieldParameter ?? "cas_rn"] = reading.Name;
                    result["result_value"] = reading.Value;
                    if (reading.Unit != null) result["result_unit"] = reading.Unit;
                    if (result.Table.Columns.Contains("result_date")) result["result_date"] = entry.Time;
                }
            _proxy.RefreshTable(true);
        }

        private DataRow SelectedSample()
        {
            var samples = _samples == null ? null : _samples.DataSource as DataTableProxyMulti;
            var row = samples == null ? null : SyreRa.EDGE.Helpers.UltraGridHelper.GetSelectedRowsUltra(_samples).FirstOrDefault() ?? _samples.ActiveRow;
            DataRow shown = row == null || !(row.ListObject is DataRowView) ? null : ((DataRowView)row.ListObject).Row;
            return shown == null ? null : samples.GetEddMasterRow(ref shown);
        }
        public UltraGrid GetChemistryGrid() { return _grid; }
        public void FormReadOnly(bool readOnly) { _grid.ReadOnly = readOnly; }

        public void Handler_AfterFormatOpened(object sender, EventArgsFormat e) { _proxy.Handler_AfterFormatOpened(sender, e); }
        public void Handler_BeforeEddOpened(object sender, EventArgsEdd e) { _proxy.Handler_BeforeEddOpened(sender, e); }
        public void Handler_AfterEddOpened(object sender, EventArgsEdd e) { _proxy.Handler_AfterEddOpened(sender, e); }

        public void FilterSamples(ref List<string> samples)
        {
            var ids = samples.Cast<object>().ToList();
            _proxy.FilterMasterTable_Master("sys_sample_code", ref ids, true);
        }
    }
}
