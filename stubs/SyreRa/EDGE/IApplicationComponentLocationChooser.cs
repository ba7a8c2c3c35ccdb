// Stand-in for the host's location chooser.
using System.Collections.Generic;
using System.Data;
namespace SyreRa.EDGE
{
    public interface IApplicationComponentLocationChooser
    {
        List<DataRow> GetSelectedLocations();
        void UpdateDataStatus(DataRow row);
    }
}
