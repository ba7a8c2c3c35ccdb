// Stand-in for the host's tab form naming an EDD column whose changes the host ignores.
using System.Data;
namespace SyreRa.EDGE.Forms
{
    public interface IIgnoredColumnChangedEdd
    {
        DataColumn IgnoredColumnChangedEdd(DataColumn ignoreColumn);
    }
}
