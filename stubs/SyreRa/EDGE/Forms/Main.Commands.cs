// Stand-in for the host main window's record commands: Edit Add/Delete record and Print run the
// selected tab's own commands (ICustomForm). Sign & Submit is in Main.SignSubmit.cs.
using System.Windows.Forms;
using SyreRa.EDGE.BaseForms.Interfaces;

namespace SyreRa.EDGE.Forms
{
    public partial class Main
    {
        public readonly ToolStripMenuItem EditMenu = new ToolStripMenuItem("&Edit");

        private void AddRecordCommands()
        {
            EditMenu.DropDownItems.Add("&Add record", null, (s, e) => { var f = GetSelectedITabForm() as ICustomForm; if (f != null) f.AddRecord(); });
            EditMenu.DropDownItems.Add("&Delete record", null, (s, e) => { var f = GetSelectedITabForm() as ICustomForm; if (f != null) f.DelRecord(); });
            EditMenu.DropDownItems.Add("&Print", null, (s, e) => { var f = GetSelectedITabForm(); if (f != null) f.Print(); });
        }
    }
}
