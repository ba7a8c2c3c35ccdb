// Stand-in for the host's grid proxy with related (child) rows.
namespace SyreRa.EDGE.Data
{
    public class DataTableProxyMultiRel : DataTableProxyMulti
    {
    }
}
