// Stand-in for the host's geology sample/specimen tab: samples above, below the specimens of the chosen sample
// (the format info's GetSampleSpecimens).
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using SyreRa.EDGE.Data;
namespace SyreRa.EDGE.GenericForms.Forms
{
    public class TabFieldSampleSpecimen : TabGenericProxyMulti
    {
        private readonly DataTableProxyMulti _specimen = new DataTableProxyMulti();
        private readonly UltraGrid _specimenGrid = new UltraGrid { Dock = DockStyle.Bottom, Height = 200 };
        public TabFieldSampleSpecimen(IFormatInfoGeo fi, object tabName) : base(fi.GetTableGeoSample(), DataTableProxyMulti.SpmTables.None, System.Convert.ToString(tabName))
        {
            _specimen.TableNameMaster = fi.GetTableGeoSampleSpecimen();
            Controls.Add(_specimenGrid);
            UltraGrid grid = _specimenGrid; Form form = this;
            _specimen.AssignUltraGrid(ref grid, ref form);
            Grid.SelectionChanged += (s, e) =>
            {
                DataRow sample = Grid.CurrentRow == null || !(Grid.CurrentRow.DataBoundItem is DataRowView) ? null : ((DataRowView)Grid.CurrentRow.DataBoundItem).Row;
                sample = sample == null ? null : GetProxy.GetEddMasterRow(ref sample);
                string number = fi.GetColumnGeoSampleNumber(_specimen.TableNameMaster);
                List<object> specimens = sample == null ? null : fi.GetSampleSpecimens(ref sample).Select(r => r[number]).ToList();
                _specimen.FilterMasterTable_Master(number, ref specimens, true);
            };
        }
        public DataTableProxyMulti GetProxySample { get { return GetProxy; } }
        public DataTableProxyMulti GetProxySpecimen { get { return _specimen; } }
        public override void Handler_AfterFormatOpened(object sender, EventArgsFormat e) { base.Handler_AfterFormatOpened(sender, e); _specimen.Handler_AfterFormatOpened(sender, e); }
        public override void Handler_AfterEddOpen(object sender, EventArgsEdd e) { base.Handler_AfterEddOpen(sender, e); _specimen.Handler_BeforeEddOpened(sender, e); _specimen.Handler_AfterEddOpened(sender, e); }
    }
}
