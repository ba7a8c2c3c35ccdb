// Stand-in for the host's COC containers list: the bottle rows (ContractMagSPM_Bottles) of a COC and samples.
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using SyreRa.EDP;
namespace SyreRa.EDGE.Extra.COC
{
    public class COCContainerControl : UserControl
    {
        private readonly DataGridView _grid = new DataGridView { Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false };
        private DataTable _bottles;
        private List<string> _samples;
        public COCContainerControl() { Controls.Add(_grid); }
        public bool AutoExpandControlHeightToGrid { get; set; }
        public string COC_Id { get; set; }
        public bool DisplayPrintCheckbox { get; set; }
        public bool DisplaySysSampleId { get; set; }
        public void Initialise(EddFormatDefinition edd, EddPackage rvf, string commentIndicator)
        {
            _bottles = edd != null && edd.Tables.Contains("ContractMagSPM_Bottles") ? edd.Tables["ContractMagSPM_Bottles"] : null;
            RefreshData();
        }
        public void FilterSamples(List<string> ids) { _samples = ids; RefreshData(); }
        public void RefreshData()
        {
            if (_bottles == null) { _grid.DataSource = null; return; }
            var view = new DataView(_bottles);
            if (_samples != null && _bottles.Columns.Contains("EDGE_RowID"))
                view.RowFilter = _samples.Count == 0 ? "1=0" : "EDGE_RowID IN (" + string.Join(",", _samples.Select(s => "'" + s.Replace("'", "''") + "'")) + ")";
            _grid.DataSource = view;
        }
    }
}
