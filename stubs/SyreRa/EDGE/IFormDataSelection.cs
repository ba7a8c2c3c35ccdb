// Stand-in for the host's form that shows the data of one location/record.
using System.Collections.Generic;
using System.Data;
namespace SyreRa.EDGE
{
    public interface IFormDataSelection
    {
        void UpdateForLocation(DataRow locationRow);
        void UpdateForRow(DataRow locationRow, DataRow recordRow);
        List<DataRow> GetRows(DataRow locationRow);
        string GetFormKey();
    }
}
