// Stand-in for the host's location chooser: the location rows selected in the main window.
using System.Collections.Generic;
using System.Data;

namespace SyreRa.EDGE.Forms
{
    public class LocationChooser
    {
        public List<DataRow> SelectedLocations { get; } = new List<DataRow>();
        public List<DataRow> GetSelectedLocations() { return new List<DataRow>(SelectedLocations); }
    }
}
