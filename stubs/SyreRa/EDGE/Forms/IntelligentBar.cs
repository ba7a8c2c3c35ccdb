// Stand-in for the host's message bar at the foot of the main window: a list of notices.
using System.Windows.Forms;

namespace SyreRa.EDGE.Forms
{
    public class IntelligentBar : ListBox
    {
        public IntelligentBar() { Dock = DockStyle.Bottom; Height = 60; }
        public void AddLine(string text) { Items.Add(text); TopIndex = Items.Count - 1; }
    }
}
