// Stand-in for the host's lithology tab (the format's geology lithology table).
using System.Data;
using SyreRa.EDGE.Data;
namespace SyreRa.EDGE.GenericForms.Forms
{
    public class TabLithology : TabGenericProxyMulti
    {
        public TabLithology(IFormatInfoGeo fi) : base(fi.GetTableGeoLithology(), DataTableProxyMulti.SpmTables.None, fi.GetTableGeoLithology()) { GetProxy.ShowColumnMaster_All(); }
    }
}
