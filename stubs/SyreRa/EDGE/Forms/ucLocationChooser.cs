// Stand-in for the host's location chooser: a list of the EDD's locations.
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
namespace SyreRa.EDGE.Forms
{
    public class ucLocationChooser : ListBox, IApplicationComponentLocationChooser
    {
        public ucLocationChooser() { SelectionMode = SelectionMode.MultiExtended; DisplayMember = "sys_loc_code"; }
        public List<DataRow> GetSelectedLocations() { return SelectedItems.OfType<DataRowView>().Select(v => v.Row).ToList(); }
        public void UpdateDataStatus(DataRow row) { Refresh(); }
    }
}
