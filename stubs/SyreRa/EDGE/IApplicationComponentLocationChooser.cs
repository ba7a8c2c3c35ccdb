// Stand-in for the host's location chooser of the main window.
using System.Collections.Generic;
using System.Data;
namespace SyreRa.EDGE
{
    public interface IApplicationComponentLocationChooser
    {
        List<DataRow> GetSelectedLocations();
        void UpdateDataStatus(DataRow locationRow);
    }
}
