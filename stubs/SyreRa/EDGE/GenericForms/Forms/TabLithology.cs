// Stand-in for the host's lithology tab (the format's geology lithology table): its grid hands cell activation and
// cell updates to the format info's classification grid handlers (Public Shared, called by name).
using System.Data;
using SyreRa.EDGE.Data;
namespace SyreRa.EDGE.GenericForms.Forms
{
    public class TabLithology : TabGenericProxyMulti
    {
        public TabLithology(IFormatInfoGeo fi) : base(fi.GetTableGeoLithology(), DataTableProxyMulti.SpmTables.None, fi.GetTableGeoLithology())
        {
            GetProxy.ShowColumnMaster_All();
            Grid.BeforeCellActivate += (s, e) => Call(fi, "Handler_GridWithClassification_BeforeCellActivate", e);
            Grid.AfterCellUpdate += (s, e) => Call(fi, "Handler_GridWithClassification_AfterCellUpdate", e);
        }
        private void Call(IFormatInfoGeo fi, string handler, object e) { var m = fi.GetType().GetMethod(handler); if (m != null) m.Invoke(null, new[] { e, GetProxy }); }
    }
}
