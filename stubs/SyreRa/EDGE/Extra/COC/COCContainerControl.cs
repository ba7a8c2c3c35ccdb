// Stand-in for the host's chain-of-custody containers control: a grid of the EDD's sample containers (bottles) of the chosen samples
// (given by sample code or by sample row id).
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using SyreRa.EDP;
namespace SyreRa.EDGE.Extra.COC
{
    public class COCContainerControl : UserControl
    {
        public const string TABLE_Containers = "ContractMagSPM_Bottles";
        private readonly DataGridView _grid = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false };
        private EddFormatDefinition _edd;
        private List<string> _samples = new List<string>();

        public COCContainerControl() { Controls.Add(_grid); }

        public string COC_Id { get; set; }
        public bool DisplayPrintCheckbox { get; set; }
        public bool DisplaySysSampleId { get; set; }
        public bool AutoExpandControlHeightToGrid { get; set; }

        public void Initialise(EddFormatDefinition edd, EddPackage rvf) { _edd = edd; RefreshData(); }
        public void Initialise(EddFormatDefinition edd, EddPackage rvf, string commentIndicator) { Initialise(edd, rvf); }
        public void FilterSamples(List<string> samples) { _samples = samples ?? new List<string>(); RefreshData(); }

        public void RefreshData()
        {
            if (_edd == null || !_edd.Tables.Contains(TABLE_Containers)) { _grid.DataSource = null; return; }
            var view = new DataView(_edd.Tables[TABLE_Containers]);
            string list = string.Join(",", _samples.Select(s => "'" + s.Replace("'", "''") + "'"));
            view.RowFilter = _samples.Count == 0 ? "1 = 0" : "sys_sample_code IN (" + list + ") OR EDGE_parent_rowID IN (" + list + ")";
            _grid.DataSource = view;
            if (_grid.Columns.Contains("sys_sample_code")) _grid.Columns["sys_sample_code"].Visible = DisplaySysSampleId;
            if (AutoExpandControlHeightToGrid) Height = Math.Max(MinimumSize.Height, _grid.ColumnHeadersHeight + _grid.Rows.Cast<DataGridViewRow>().Sum(r => r.Height) + 4);
        }
    }
}
