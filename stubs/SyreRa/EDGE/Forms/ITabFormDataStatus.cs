// Stand-in for the host's data status of a tab: its rows of a location, their errors and counts.
using System.Collections.Generic;
using System.Data;
namespace SyreRa.EDGE.Forms
{
    public interface ITabFormDataStatus
    {
        List<DataRow> GetTabDataRows(List<Task> tasks, DataRow locationRow);
        void EvaluateErrorCounter(List<DataRow> tabRows, ref int countErrors);
        void EvaluateRowCounters(List<DataRow> tabRows, ref int countSpm, ref int countSpmEdd, ref int countEddAdHoc);
    }
}
