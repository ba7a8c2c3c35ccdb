// Stand-in for the host's control helpers.
using System.Collections.Generic;
using System.Windows.Forms;
namespace SyreRa.EDGE.Helpers
{
    public static class ControlHelper
    {
        /// <summary>The control and all its descendants.</summary>
        public static List<Control> GetControls(Control c)
        {
            var list = new List<Control> { c };
            foreach (Control child in c.Controls) list.AddRange(GetControls(child));
            return list;
        }
    }
}
