// Stand-in for the host main window's lite export (Tools → Lite export): while it is on, the selected tab that exports
// to the lite export is enabled for it (its lite toolbar adds its items); the lite manager writes them to
// <EDD name>-lite.xml in the local working folder.
using System.IO;
using System.Windows.Forms;

namespace SyreRa.EDGE.Forms
{
    public partial class Main
    {
        public LiteManager Lite { get; private set; }
        public readonly ToolStripMenuItem LiteCommand = new ToolStripMenuItem("&Lite export") { CheckOnClick = true };

        private void AddLiteCommand()
        {
            ToolsMenu.DropDownItems.Add(LiteCommand);
            LiteCommand.CheckedChanged += (s, e) => { Lite = LiteCommand.Checked ? new LiteManager(Path.Combine(SyreRa.Common.Settings.GetLocalWorkingFolder(), Edd.Name + "-lite.xml")) : null; EnableLite(); };
            Tabs.SelectedIndexChanged += (s, e) => { if (Lite != null) EnableLite(); };
        }

        private void EnableLite()
        {
            var tab = GetSelectedITabForm();
            if (tab is ITabExporterLite) Call(tab, "EnableExportToLite", () => ((ITabExporterLite)tab).EnableExportToLite(Lite, Lite != null));
        }
    }
}
