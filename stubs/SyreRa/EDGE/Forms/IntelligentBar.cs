// Stand-in for the host's message bar of the main window.
using System.Windows.Forms;
namespace SyreRa.EDGE.Forms
{
    public class IntelligentBar : ListBox
    {
        public void AddLine(string text) { Items.Add(text); TopIndex = Items.Count - 1; }
    }
}
