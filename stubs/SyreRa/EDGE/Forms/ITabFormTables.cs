// Stand-in for the host's tab-form table information: the EDD tables a tab uses and whether a format has them.
using System.Collections.Generic;
namespace SyreRa.EDGE.Forms
{
    public interface ITabFormTables
    {
        List<string> GetUsedTableNames();
        bool IsCompatibleFormat(Format aFormat);
    }
}
