// Stand-in for the host's per-location row counts and error state of a tab's table.
using System.Data;
namespace SyreRa.EDGE.Data
{
    public interface IProxyTable
    {
        int TabRowsCount(DataRow locationRow);
        bool HasSPMRows(DataRow locationRow);
        bool TabInError(DataRow locationRow);
    }
}
