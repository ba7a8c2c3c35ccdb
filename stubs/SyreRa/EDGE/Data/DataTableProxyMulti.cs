// Stand-in for the host's master/detail proxy table (e.g. samples and their field results): its rows are the detail rows of the filtered master keys, edits go back to the EDD.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using SyreRa.EDP;
namespace SyreRa.EDGE.Data
{
    public class DataTableProxyMulti : DataTable
    {
        public enum SpmTables { None, SampleSpmAll }

        private Format _format;
        private EddFormatDefinition _edd;
        private readonly List<KeyValuePair<string, string>> _mappings = new List<KeyValuePair<string, string>>();
        private readonly List<string> _copyToDetail = new List<string>(), _sort = new List<string>();
        private readonly Dictionary<DataRow, DataRow> _source = new Dictionary<DataRow, DataRow>();
        private readonly Dictionary<string, bool> _groups = new Dictionary<string, bool>(), _individuals = new Dictionary<string, bool>();
        private string _masterColumn;
        private List<object> _masterIds, _detailIds;
        private bool _rebuilding, _allGroups;

        public DataTableProxyMulti() { ColumnChanged += (s, e) => { DataRow row; if (!_rebuilding && _source.TryGetValue(e.Row, out row) && row.Table.Columns.Contains(e.Column.ColumnName)) row[e.Column.ColumnName] = e.ProposedValue; }; }

        public string TableNameMaster { get; set; }
        public string TableNameDetail { get; set; }
        public string TableNameCalibration { get; set; }
        public string TableNameEquipment { get; set; }
        public string EddField_FieldParameter { get; set; }
        public SpmTables TableSpm { get; set; }
        public bool PersistColumnOrder { get; set; }
        public bool ShowColumnsSPM { get; set; }
        public bool ShowAllMasterColum { get; set; }
        public bool UnitLock { get; set; }
        public bool DefaultDeleteAnswerIsYes { get; set; }
        public bool ShowRowGroup { get; set; }
        public bool ShowRowUnit { get; set; }
        public bool ShowRowEquipment { get; set; }
        /// <summary>SPM sample column -> master column, for samples made from SPM rows.</summary>
        public Dictionary<string, string> MappingMasterSpm { get; } = new Dictionary<string, string>();

        public Format GetFormat() { return _format; }
        public void Handler_AfterFormatOpened(object sender, EventArgsFormat e) { _format = e.Format; _edd = e.Format.Edd; Rebuild(); }
        public void Handler_BeforeEddOpened(object sender, EventArgsEdd e) { _rebuilding = true; Rows.Clear(); _source.Clear(); _rebuilding = false; }
        public void Handler_AfterEddOpened(object sender, EventArgsEdd e) { _edd = e.Edd; Rebuild(); }

        public void AddMappingMaster(string masterColumn, string detailColumn) { _mappings.Add(new KeyValuePair<string, string>(masterColumn, detailColumn)); }
        public void CopyMasterToDetail(string column) { _copyToDetail.Add(column); }
        public void SortByColumnMaster(string column) { _sort.Add(column); Rebuild(); }
        private UltraGrid _grid;
        public void AssignUltraGrid(ref UltraGrid grid, ref Form form) { _grid = grid; grid.AllowUserToAddRows = false; grid.DataSource = DefaultView; }

        public void FilterMasterTable_Master(string column, ref List<object> ids, bool show) { _masterColumn = column; _masterIds = ids; Rebuild(); }
        public void FilterDetailTable_Result(ref List<object> ids) { _detailIds = ids; Rebuild(); }
        public void FilterDetailTable_Result_SPM(ref List<object> ids) { _detailIds = ids; Rebuild(); }

        public bool HasSpmData()
        {
            return TableSpm == SpmTables.SampleSpmAll && _edd != null && _edd.Tables.Contains("SampleSPM_v1") && _edd.Tables["SampleSPM_v1"].Rows.Count > 0;
        }

        public void ShowResultGroup(bool show) { ShowRowGroup = show; }
        public void ShowResultUnit(bool show) { ShowRowUnit = show; }
        public void ShowResultDate(bool show) { }
        public void ShowResultGroup(string group, string fieldName, bool show)
        {
            _groups[group] = show;
            foreach (var key in _individuals.Keys.Where(k => k.StartsWith(group + "|")).ToList()) _individuals.Remove(key);
        }
        public void ShowResultIndividual(string group, string fieldName, string cas, bool show) { _individuals[group + "|" + cas] = show; }
        /// <summary>Shows the listed groups only; null shows every group.</summary>
        public void ShowResultGroups(ref List<string> groups)
        {
            _groups.Clear(); _individuals.Clear();
            _allGroups = groups == null;
            if (groups != null) foreach (var g in groups) _groups[g] = true;
        }
        public bool IsVisibleResultColumn(string group, string fieldName, string cas)
        {
            bool shown;
            if (_individuals.TryGetValue(group + "|" + cas, out shown)) return shown;
            return _groups.TryGetValue(group, out shown) ? shown : _allGroups;
        }

        private string DetailKey(string masterColumn)
        {
            var map = _mappings.FirstOrDefault(m => m.Key == masterColumn);
            return map.Value ?? masterColumn;
        }

        /// <summary>The master row of a proxy (detail) row, by the first mapping.</summary>
        public DataRow GetEddMasterRow(ref DataRow row)
        {
            if (_edd == null || !_edd.Tables.Contains(TableNameMaster) || _mappings.Count == 0) return null;
            var key = _mappings[0];
            var value = row[key.Value];
            return _edd.Tables[TableNameMaster].Rows.Cast<DataRow>().FirstOrDefault(r => r.RowState != DataRowState.Deleted && Equals(r[key.Key], value));
        }

        /// <summary>Adds a detail row for each master row, with the mapped and copied columns.</summary>
        public List<DataRow> AddRows(ref List<DataRow> masterRows, object detailValues, string source, bool show)
        {
            var added = new List<DataRow>();
            if (_edd == null || !_edd.Tables.Contains(TableNameDetail)) return added;
            var detail = _edd.Tables[TableNameDetail];
            foreach (var master in masterRows)
            {
                var row = detail.NewRow();
                foreach (var map in _mappings.Concat(_copyToDetail.Select(c => new KeyValuePair<string, string>(c, c))))
                    if (master.Table.Columns.Contains(map.Key) && detail.Columns.Contains(map.Value)) row[map.Value] = master[map.Key];
                detail.Rows.Add(row);
                added.Add(row);
            }
            Rebuild();
            return added;
        }

        private void Rebuild()
        {
            if (_edd == null || TableNameDetail == null || !_edd.Tables.Contains(TableNameDetail)) return;
            _rebuilding = true;
            var detail = _edd.Tables[TableNameDetail];
            Rows.Clear(); _source.Clear();
            if (Columns.Count == 0)
            {
                foreach (DataColumn c in detail.Columns) Columns.Add(c.ColumnName, c.DataType);
                if (_grid != null) { _grid.DataSource = null; _grid.DataSource = DefaultView; }
            }
            string key = _masterColumn == null ? null : DetailKey(_masterColumn);
            foreach (DataRow row in detail.Rows)
            {
                if (row.RowState == DataRowState.Deleted) continue;
                if (key != null && detail.Columns.Contains(key) && !In(_masterIds, row[key]) || key != null && _detailIds != null && !In(_detailIds, row[key])) continue;
                var copy = Rows.Add(row.ItemArray);
                _source[copy] = row;
            }
            DefaultView.Sort = string.Join(",", _sort.Select(DetailKey).Where(Columns.Contains).Distinct());
            _rebuilding = false;
        }

        private static bool In(List<object> ids, object value)
        {
            return ids == null || ids.Any(id => Equals(id == null ? null : id.ToString(), value == DBNull.Value ? null : value.ToString()));
        }
    }
}
