// Stand-in for the host's grid proxy, bound to a grid and kept in step with the EDD rows both ways: a DataTable showing
// chosen columns of an EDD master table (columns "master|<table>|<column>"), or, with a detail table set (e.g. samples
// and their field results), the detail rows of the filtered master keys.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using SyreRa.EDGE.Enums;
using SyreRa.EDP;
namespace SyreRa.EDGE.Data
{
    public class DataTableProxyMulti : DataTable
    {
        public enum SpmTables { None, SampleSpmAll, FieldSample, Activity }
        /// <summary>A dynamic column's per-cell setup (style, value list) before a cell is edited.</summary>
        public interface IProxyColumnConfigurator
        {
            void SetupUltraWinGridCell(ref UltraGridCell cell, ref DataRow eddRow, ref DataRow spmRow, ref Format format);
            void Handler_Grid_BeforeCellActivate(object sender, CancelableCellEventArgs e, ref DataRow eddRow, ref DataRow spmRow, ref Format format);
        }

        private const string LinkColumn = "proxy|row";
        private readonly List<string> _shown = new List<string>();
        private readonly Dictionary<string, string> _captions = new Dictionary<string, string>();
        private readonly Dictionary<string, IProxyColumnConfigurator> _configurators = new Dictionary<string, IProxyColumnConfigurator>();
        private readonly HashSet<string> _noCopy = new HashSet<string>();
        private readonly List<DataRow> _copied = new List<DataRow>();
        private bool _all, _syncing;
        private Format _format;
        private DataTable _master;
        private UltraGrid _grid;
        private List<object> _filterValues;
        private string _filterColumn;
        // Detail mode: master column -> detail column mappings, copied columns, sort, result groups shown.
        private EddFormatDefinition _edd;
        private readonly List<KeyValuePair<string, string>> _mappings = new List<KeyValuePair<string, string>>();
        private readonly List<string> _copyToDetail = new List<string>(), _sort = new List<string>();
        private readonly Dictionary<string, bool> _groups = new Dictionary<string, bool>(), _individuals = new Dictionary<string, bool>();
        private List<object> _detailIds;
        private bool _allGroups;

        public DataTableProxyMulti() { Columns.Add(LinkColumn, typeof(object)); }
        public string TableNameMaster { get; set; }
        public string TableNameDetail { get; set; }
        public string TableNameCalibration { get; set; }
        public string TableNameEquipment { get; set; }
        public string EddField_FieldParameter { get; set; }
        public bool ShowColumnsSPM { get; set; }
        public bool ShowAllMasterColum { get; set; }
        public bool UnitLock { get; set; }
        public bool DefaultDeleteAnswerIsYes { get; set; }
        public bool ShowRowGroup { get; set; }
        public bool ShowRowUnit { get; set; }
        public bool ShowRowEquipment { get; set; }
        /// <summary>SPM sample column -> master column, for samples made from SPM rows.</summary>
        public Dictionary<string, string> MappingMasterSpm { get; } = new Dictionary<string, string>();
        private bool Detail { get { return TableNameDetail != null; } }
        public SpmTables TableSpm { get; set; }
        public object TableSpmActivityType { get; set; }
        public int DefaultWidthForCardView { get; set; }
        public bool DisableProxyColumnFile { get; set; }
        public bool PersistColumnOrder { get; set; }
        public bool AddRowsNeedParentRows { get; set; }
        public bool HasSpmData()
        {
            return TableSpm == SpmTables.SampleSpmAll && _edd != null && _edd.Tables.Contains("SampleSPM_v1") && _edd.Tables["SampleSPM_v1"].Rows.Count > 0;
        }
        /// <summary>Tells whether an EDD row is in error (the host sets the rule).</summary>
        public Func<DataRow, bool> TabHasError { get; set; }
        public event EventHandler<UltraGridColumn> ColumnVisibleChanged;

        private string Key(string col) { return "master|" + TableNameMaster + "|" + col; }
        public void AddMappingMaster(string masterColumn, string detailColumn) { _mappings.Add(new KeyValuePair<string, string>(masterColumn, detailColumn)); }
        public void ShowColumnMaster(string col, Type type, string caption, bool readOnly = false) { if (!_shown.Contains(col)) _shown.Add(col); _captions[col] = caption; }
        public void ShowColumnMaster_DynamicColumn(string col, string caption, IProxyColumnConfigurator cfg, bool flag) { ShowColumnMaster(col, typeof(string), caption); _configurators[col] = cfg; }
        public void ShowColumnMaster_RefValue(string col, string caption, string refTable, string refField) { ShowColumnMaster(col, typeof(string), caption); }
        public void ShowColumnMaster_Boolean(string col, string caption, string trueText, string falseText, bool flag) { ShowColumnMaster(col, typeof(string), caption); }
        public void ShowColumnMaster_Splitter(string caption, int position) { }
        public void ShowColumnMaster_All() { _all = true; }
        public void SetColumnCaption_Master_RefValue(string col, string caption) { _captions[col] = caption; }
        public void AddCompletnessCheckAll(string col) { }
        public void DoNotCopyColumnOnCopy(string col) { _noCopy.Add(col); }
        public void CopyMasterToDetail(string col) { _copyToDetail.Add(col); }
        public void SortByColumnMaster(string column) { _sort.Add(column); Rebuild(); }
        public void FilterDetailTable_Result(ref List<object> ids) { _detailIds = ids; Rebuild(); }
        public void FilterDetailTable_Result_SPM(ref List<object> ids) { _detailIds = ids; Rebuild(); }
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
        public void SeparateDateTimeNot(string col) { }
        public void AddDropDown_FromTable(string col, string rvfTable, string valueCol, string displayCol, bool flag) { }
        public Format GetFormat() { return _format; }
        public EddTable GetTableMaster() { return _master as EddTable; }
        public string GetColumnNameMasterFromEDD(string col) { return Key(col); }
        public string GetColumnNameMasterFromProxy(string key) { return key != null && key.StartsWith("master|") ? key.Substring(key.LastIndexOf('|') + 1) : key; }
        public DataColumn GetColumnEdd(UltraGridColumn col) { string c = GetColumnNameMasterFromProxy(col.Key); return _master != null && _master.Columns.Contains(c) ? _master.Columns[c] : null; }
        public DataRow GetProxyRow(UltraGridCell cell) { var v = cell.Row.ListObject as DataRowView; return v == null ? null : v.Row; }
        /// <summary>The EDD master row of a proxy row: its own EDD row, or in detail mode the master row of its
        /// detail row (by the first mapping).</summary>
        public DataRow GetEddMasterRow(ref DataRow proxyRow)
        {
            if (!Detail) return proxyRow == null || proxyRow.Table != this ? proxyRow : proxyRow[LinkColumn] as DataRow;
            if (_edd == null || !_edd.Tables.Contains(TableNameMaster) || _mappings.Count == 0) return null;
            var key = _mappings[0];
            var value = proxyRow[key.Value];
            return _edd.Tables[TableNameMaster].Rows.Cast<DataRow>().FirstOrDefault(r => r.RowState != DataRowState.Deleted && Equals(r[key.Key], value));
        }
        public object GetValueFromRowMaster(UltraGridRow row, string col) { DataRow r = row == null ? null : ((DataRowView)row.ListObject).Row; r = r == null ? null : GetEddMasterRow(ref r); return r == null ? null : r[col]; }
        public List<DataRow> GetSelectedRowsEdd()
        {
            if (_grid == null) return new List<DataRow>();
            return _grid.SelectedRows.Cast<DataGridViewRow>().Concat(_grid.SelectedCells.Cast<DataGridViewCell>().Select(c => c.OwningRow)).Distinct()
                .Select(r => r.DataBoundItem as DataRowView).Where(v => v != null).Select(v => v.Row[LinkColumn] as DataRow).Where(r => r != null).ToList();
        }
        public DataColumn IgnoredColumnChangedEdd(DataColumn col) { return col; }
        public bool IsVisibleResultColumns() { return Detail ? Columns.Count > 1 : _shown.Count > 0; }

        public void Handler_AfterFormatOpened(object sender, EventArgsFormat e) { _format = e.Format; _edd = e.Format.Edd; Rebuild(); }
        public void Handler_BeforeEddOpened(object sender, EventArgsEdd e) { _syncing = true; Rows.Clear(); _syncing = false; if (_master != null) { _master.RowChanged -= Master_RowChanged; _master.RowDeleted -= Master_RowChanged; } _master = null; Rows.Clear(); }
        public void Handler_AfterEddOpened(object sender, EventArgsEdd e)
        {
            _edd = e.Edd;
            if (Detail) { Rebuild(); return; }
            _master = e.Edd != null && TableNameMaster != null && e.Edd.Tables.Contains(TableNameMaster) ? e.Edd.Tables[TableNameMaster] : null;
            if (_master == null) return;
            if (_format != null && _format.Edd != e.Edd) _format.Edd = e.Edd;
            int count = Columns.Count;
            foreach (DataColumn c in _master.Columns)
                if ((_all || _shown.Contains(c.ColumnName)) && !Columns.Contains(Key(c.ColumnName)))
                    Columns.Add(Key(c.ColumnName), typeof(object)).Caption = _captions.ContainsKey(c.ColumnName) ? _captions[c.ColumnName] : c.ColumnName;
            if (Columns.Count != count) Rebind();
            _master.RowChanged += Master_RowChanged;
            _master.RowDeleted += Master_RowChanged;
            RefreshTable(true);
        }
        public void Handler_AfterTaskFilterChanged(object sender, EventArgsTaskFilter e) { }
        public void Handler_AfterLocationFilterChanged(object sender, EventArgsLocationFilter e) { }
        public void Handler_AfterLocationSelected(object sender, IApplicationComponentLocationChooser chooser) { }
        public void Handler_AfterTabSelected(object sender, Forms.ITabForm tab, bool isSelf) { }

        /// <summary>A changed EDD row updates its proxy row in place (a grid may be editing another row); other changes rebuild the rows.</summary>
        private void Master_RowChanged(object sender, DataRowChangeEventArgs e)
        {
            if (_syncing) return;
            DataRow p = e.Action == DataRowAction.Change && _filterValues == null ? Rows.Cast<DataRow>().FirstOrDefault(r => r.RowState != DataRowState.Deleted && r[LinkColumn] == e.Row) : null;
            if (p == null) { RefreshTable(true); return; }
            _syncing = true;
            try { foreach (DataColumn c in Columns) if (c.ColumnName != LinkColumn) p[c] = e.Row[GetColumnNameMasterFromProxy(c.ColumnName)]; p.AcceptChanges(); }
            finally { _syncing = false; }
        }
        /// <summary>Rebuilds the proxy rows from the EDD master rows (filtered, comment rows left out).</summary>
        public void RefreshTable(bool flag)
        {
            if (Detail) { Rebuild(); return; }
            if (_master == null) return;
            _syncing = true;
            try
            {
                Rows.Clear();
                foreach (DataRow m in _master.Rows)
                {
                    if (m.RowState == DataRowState.Deleted) continue;
                    if (_format != null && _format.Edd != null && _format.Edd.IsCommentRow(m)) continue;
                    if (_filterValues != null && _master.Columns.Contains(_filterColumn) && !_filterValues.Any(v => Equals(Convert.ToString(v), Convert.ToString(m[_filterColumn])))) continue;
                    DataRow p = NewRow();
                    p[LinkColumn] = m;
                    foreach (DataColumn c in Columns) if (c.ColumnName != LinkColumn) p[c] = m[GetColumnNameMasterFromProxy(c.ColumnName)];
                    Rows.Add(p);
                }
                AcceptChanges();
            }
            finally { _syncing = false; }
        }
        public void RefreshRows() { RefreshTable(true); }
        protected override void OnColumnChanged(DataColumnChangeEventArgs e)
        {
            if (!_syncing && e.Column.ColumnName != LinkColumn)
            {
                DataRow m = e.Row[LinkColumn] as DataRow;
                if (m != null && m.Table.Columns.Contains(GetColumnNameMasterFromProxy(e.Column.ColumnName)))
                {
                    _syncing = true;
                    try
                    {
                        m[GetColumnNameMasterFromProxy(e.Column.ColumnName)] = e.ProposedValue ?? DBNull.Value;
                        // the row shows what the EDD's handler set in the other columns
                        foreach (DataColumn c in Columns)
                        {
                            string n = GetColumnNameMasterFromProxy(c.ColumnName);
                            if (c != e.Column && c.ColumnName != LinkColumn && m.Table.Columns.Contains(n) && !Equals(e.Row[c], m[n])) e.Row[c] = m[n];
                        }
                    }
                    finally { _syncing = false; }
                }
            }
            base.OnColumnChanged(e);
        }
        /// <summary>A row added in the grid becomes a new EDD master row.</summary>
        protected override void OnRowChanged(DataRowChangeEventArgs e)
        {
            if (!_syncing && !Detail && e.Action == DataRowAction.Add && _master != null && e.Row[LinkColumn] == DBNull.Value)
            {
                _syncing = true;
                try
                {
                    DataRow m = _master.NewRow();
                    foreach (DataColumn c in Columns) if (c.ColumnName != LinkColumn) m[GetColumnNameMasterFromProxy(c.ColumnName)] = e.Row[c];
                    _master.Rows.Add(m);
                    e.Row[LinkColumn] = m;
                }
                finally { _syncing = false; }
            }
            base.OnRowChanged(e);
        }
        protected override void OnRowDeleted(DataRowChangeEventArgs e)
        {
            base.OnRowDeleted(e);
            if (_syncing) return;
            var m = e.Row[LinkColumn, DataRowVersion.Original] as DataRow;
            if (m != null && m.RowState != DataRowState.Deleted) { _syncing = true; try { m.Delete(); } finally { _syncing = false; } }
        }

        /// <summary>Adds one master row per given row (location or sample), copying its location (and sample) key, the task code and its row id as parent row id; each new row gets its own row id.</summary>
        public List<DataRow> AddRows(List<DataRow> rows, string taskCode, string source, bool flag, object extra, int count)
        {
            var added = new List<DataRow>();
            if (_master == null || rows == null) return added;
            foreach (DataRow r in rows)
                for (int i = 0; i < count; i++)
                {
                    DataRow m = _master.NewRow();
                    foreach (string c in new[] { "sys_loc_code", "sys_sample_code" })
                        if (_master.Columns.Contains(c) && r.Table.Columns.Contains(c)) m[c] = r[c];
                    if (taskCode != null && _master.Columns.Contains("task_code")) m["task_code"] = taskCode;
                    if (_master.Columns.Contains("EDGE_parent_rowID") && r.Table.Columns.Contains("EDGE_rowID")) m["EDGE_parent_rowID"] = r["EDGE_rowID"];
                    if (_master.Columns.Contains("EDGE_rowID")) m["EDGE_rowID"] = Guid.NewGuid().ToString();
                    _master.Rows.Add(m);
                    added.Add(m);
                }
            return added;
        }
        /// <summary>Detail mode: adds a detail row for each master row, with the copied and then the mapped columns.</summary>
        public List<DataRow> AddRows(ref List<DataRow> masterRows, object detailValues, string source, bool show)
        {
            var added = new List<DataRow>();
            if (_edd == null || !_edd.Tables.Contains(TableNameDetail)) return added;
            var detail = _edd.Tables[TableNameDetail];
            foreach (var master in masterRows)
            {
                var row = detail.NewRow();
                foreach (var map in _copyToDetail.Select(c => new KeyValuePair<string, string>(c, c)).Concat(_mappings))
                    if (master.Table.Columns.Contains(map.Key) && detail.Columns.Contains(map.Value)) row[map.Value] = master[map.Key];
                detail.Rows.Add(row);
                added.Add(row);
            }
            Rebuild();
            return added;
        }

        private string DetailKey(string masterColumn)
        {
            var map = _mappings.FirstOrDefault(m => m.Key == masterColumn);
            return map.Value ?? masterColumn;
        }

        /// <summary>Detail mode: the proxy rows are the detail rows of the filtered master keys (and listed detail ids).</summary>
        private void Rebuild()
        {
            if (!Detail || _edd == null || !_edd.Tables.Contains(TableNameDetail)) return;
            _syncing = true;
            var detail = _edd.Tables[TableNameDetail];
            Rows.Clear();
            int count = Columns.Count;
            foreach (DataColumn c in detail.Columns) if (!Columns.Contains(c.ColumnName)) Columns.Add(c.ColumnName, c.DataType);
            if (Columns.Count != count) Rebind();
            string key = _filterColumn == null ? null : DetailKey(_filterColumn);
            foreach (DataRow row in detail.Rows)
            {
                if (row.RowState == DataRowState.Deleted) continue;
                if (key != null && detail.Columns.Contains(key) && !In(_filterValues, row[key]) || key != null && _detailIds != null && !In(_detailIds, row[key])) continue;
                DataRow p = NewRow();
                p[LinkColumn] = row;
                foreach (DataColumn c in detail.Columns) p[c.ColumnName] = row[c];
                Rows.Add(p);
            }
            DefaultView.Sort = string.Join(",", _sort.Select(DetailKey).Where(Columns.Contains).Distinct());
            _syncing = false;
        }

        /// <summary>Binds the grid again, so that it shows columns added after it was bound.</summary>
        private void Rebind()
        {
            if (_grid == null) return;
            object source = _grid.DataSource;
            _grid.DataSource = null;
            _grid.DataSource = source;
        }

        private static bool In(List<object> ids, object value)
        {
            return ids == null || ids.Any(id => Equals(id == null ? null : id.ToString(), value == DBNull.Value ? null : value.ToString()));
        }

        public List<DataRow> AddRows_Master_Activity(List<DataRow> locations, string taskCode, object activityType)
        {
            var added = AddRows(locations, taskCode, "location", true, null, 1);
            if (activityType != null && _master != null && _master.Columns.Contains("activity_type")) foreach (DataRow m in added) m["activity_type"] = activityType;
            return added;
        }
        /// <summary>Deletes the selected proxy rows (each takes its EDD row with it).</summary>
        public void RemoveRows() { foreach (DataRow p in GetSelectedRowsEdd().SelectMany(m => Rows.Cast<DataRow>().Where(r => r.RowState != DataRowState.Deleted && r[LinkColumn] == m)).ToList()) p.Delete(); RefreshTable(true); }
        public void FilterMasterTable_Master(string col, ref List<object> values, bool flag) { _filterColumn = col; _filterValues = values; if (Detail) Rebuild(); else RefreshTable(true); }
        public void FilterMasterTable_SPM(string col, object value) { var values = value == null ? null : new List<object> { value }; FilterMasterTable_Master(col, ref values, true); }

        public void AssignUltraGrid(ref UltraGrid assigned, ref Form form)
        {
            UltraGrid grid = _grid = assigned;
            grid.AutoGenerateColumns = true;
            if (Detail) grid.AllowUserToAddRows = false;
            grid.ColumnAdded += (s, e) => { e.Column.Visible = e.Column.Name != LinkColumn; if (Columns.Contains(e.Column.Name)) e.Column.HeaderText = Columns[e.Column.Name].Caption; };
            grid.DataSource = Detail ? (object)DefaultView : this;
            grid.DataBindingComplete += (s, e) =>
            {
                foreach (DataGridViewColumn c in grid.Columns) { c.Visible = c.Name != LinkColumn; if (Columns.Contains(c.Name)) c.HeaderText = Columns[c.Name].Caption; }
            };
            grid.BeforeCellActivate += (s, e) =>
            {
                IProxyColumnConfigurator cfg;
                if (!_configurators.TryGetValue(GetColumnNameMasterFromProxy(e.Cell.Column.Key), out cfg)) return;
                DataRow m = GetProxyRow(e.Cell); m = GetEddMasterRow(ref m); DataRow spm = null; Format f = _format; UltraGridCell cell = e.Cell;
                // a column with a lookup in the reference values lists them in a drop-down grid
                var lookup = m == null ? null : m.Table.Columns[GetColumnNameMasterFromProxy(e.Cell.Column.Key)].ExtendedProperties;
                if (cell.ValueList == null && lookup != null && lookup["Lookup"] is string && f.Rvf.Tables.Contains((string)lookup["Lookup"])) cell.ValueList = new UltraDropDown(f.Rvf.Tables[(string)lookup["Lookup"]], (string)lookup["LookupColumn"]);
                cfg.SetupUltraWinGridCell(ref cell, ref m, ref spm, ref f);
                cfg.Handler_Grid_BeforeCellActivate(s, e, ref m, ref spm, ref f);
            };
        }
        public void SelectRows(RowSelectionMode mode, bool flag = true)
        {
            if (_grid == null) return;
            foreach (DataGridViewRow r in ((DataGridView)_grid).Rows)
                r.Selected = mode == RowSelectionMode.All ? true : mode == RowSelectionMode.None ? false : !r.Selected;
        }
        public void CardView(bool card, bool flag) { if (_grid != null) _grid.DisplayLayout.Bands[0].CardView = card; }
        public void DisplayDataAs(DataDisplayMode mode) { }
        public void Print() { }
        public void ColumnChooser() { }
        public void ExcelCopy() { if (_grid != null && _grid.GetClipboardContent() != null) Clipboard.SetDataObject(_grid.GetClipboardContent()); }
        public void ExcelPaste() { }
        public void ExcelUndo() { RejectChanges(); }
        public void FilteringOnOff() { }
        public void AutoFill() { }
        public void AttachFile() { }
        /// <summary>Remembers the selected rows for PasteRows.</summary>
        public void CopyRows() { _copied.Clear(); _copied.AddRange(GetSelectedRowsEdd()); }
        /// <summary>Adds a copy of each copied row, without the columns marked not to copy (and the location unless withLocation).</summary>
        public void PasteRows(bool withLocation)
        {
            foreach (DataRow r in _copied)
            {
                DataRow m = _master.NewRow();
                foreach (DataColumn c in _master.Columns)
                    if (!_noCopy.Contains(c.ColumnName) && (withLocation || c.ColumnName != "sys_loc_code") && !(c.AutoIncrement)) m[c] = r[c.ColumnName];
                _master.Rows.Add(m);
            }
        }
        public bool GetAttachmentData(ref DataRow parentRow, ref DataRow extraData, bool flag)
        {
            var sel = GetSelectedRowsEdd();
            parentRow = sel.FirstOrDefault();
            extraData = null;
            return parentRow != null;
        }
        /// <summary>The lite export group of the rows shown; groups take the rows other proxies show.</summary>
        public List<LiteForm> GetLiteForms(string name, ref string errorText) { return new List<LiteForm> { new LiteForm(name, Shown()) }; }
        public void AddToLiteForm_Master(LiteForm form, string caption) { form.Tables.Add(Shown()); }
        public void AddToLiteForm_Detail(LiteForm form, string caption, bool flag) { form.Tables.Add(Shown()); }
        private DataTable Shown()
        {
            DataTable source = Detail ? _edd.Tables[TableNameDetail] : _master, shown = new DataTable(source.TableName);
            foreach (DataColumn c in source.Columns) shown.Columns.Add(c.ColumnName, c.DataType);
            foreach (DataRow p in Rows) if (p.RowState != DataRowState.Deleted && p[LinkColumn] is DataRow) shown.Rows.Add(((DataRow)p[LinkColumn]).ItemArray);
            return shown;
        }
        private IEnumerable<DataRow> RowsOf(DataRow locationRow)
        {
            if (_master == null || locationRow == null || !_master.Columns.Contains("sys_loc_code")) return Enumerable.Empty<DataRow>();
            return _master.Select().Where(r => Convert.ToString(r["sys_loc_code"]) == Convert.ToString(locationRow["sys_loc_code"]) && !(_format != null && _format.Edd.IsCommentRow(r)));
        }
        public int TabRowsCount(DataRow locationRow) { return RowsOf(locationRow).Count(); }
        public bool HasSPMRows(DataRow locationRow) { return false; }
        public bool TabInError(DataRow locationRow) { return TabHasError != null && RowsOf(locationRow).Any(TabHasError); }
    }
}
