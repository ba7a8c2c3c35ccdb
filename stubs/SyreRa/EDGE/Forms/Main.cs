// Stand-in for the host's main window: a tab area with File and Tools menus, opened on a format
// folder; one tab per EDD table, each an editable grid.
using System;
using System.IO;
using System.Linq;
using System.Data;
using System.Windows.Forms;
using SyreRa.EDP;

namespace SyreRa.EDGE.Forms
{
    public class Main : Form
    {
        private static Main _instance;
        public static Main GetInstance() { return _instance; }

        public readonly TabControl Tabs = new TabControl { Dock = DockStyle.Fill };
        public readonly ToolStripMenuItem FileMenu = new ToolStripMenuItem("&File");
        public readonly ToolStripMenuItem ToolsMenu = new ToolStripMenuItem("&Tools");

        public string FormatFolder { get; private set; }
        public EddFormatDefinition Edd { get; private set; }

        public Main()
        {
            _instance = this;
            Text = "EDGE";
            Width = 1100; Height = 750;
            var menu = new MenuStrip();
            menu.Items.Add(FileMenu);
            menu.Items.Add(ToolsMenu);
            FileMenu.DropDownItems.Add("E&xit", null, (s, e) => Close());
            Controls.Add(Tabs);
            Controls.Add(menu);
            MainMenuStrip = menu;
        }

        /// <summary>Opens the format held in the folder: its schema (the .xsd beside the -enum include).</summary>
        public void OpenFormat(string folder)
        {
            FormatFolder = Path.GetFullPath(folder);
            string xsd = Directory.GetFiles(FormatFolder, "*.xsd").OrderBy(f => f).FirstOrDefault();
            if (xsd == null) { Text = "EDGE - no format in " + FormatFolder; return; }
            _format = new Format(FormatFolder);
            Edd = _format.Edd;
            Text = "EDGE - " + Edd.Name;
            ShowTables();
        }

        private Format _format;
        public Format GetFormat() { return _format; }

        /// <summary>Opens the format again from its folder (after its files changed).</summary>
        public bool ReopenFormat(bool backup, bool quiet) { OpenFormat(FormatFolder); return _format != null; }

        public System.Collections.Generic.List<string> GetTabNames() { return Tabs.TabPages.Cast<TabPage>().Select(p => p.Name).ToList(); }

        /// <summary>The EDP options: the option files in the EDP folder beside the program.</summary>
        public Form GetEdpOptions()
        {
            string folder = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "EDP");
            var list = new ListBox { Dock = DockStyle.Fill };
            if (Directory.Exists(folder)) list.Items.AddRange(Directory.GetFiles(folder, "*.xml").Select(Path.GetFileName).ToArray());
            var form = new Form { Text = "EDP options - " + folder, Width = 500, Height = 300, StartPosition = FormStartPosition.CenterParent };
            form.Controls.Add(list);
            return form;
        }

        public void RefreshCurrentUser() { Format.RefreshCurrentUser(); }

        /// <summary>Lists a plug-in command in the Tools menu; each click runs a new instance of it.</summary>
        public void AddTool(Type toolType)
        {
            var tool = (IPluginForm)Activator.CreateInstance(toolType);
            ToolsMenu.DropDownItems.Add(tool.GetName(), tool.GetImage(), (s, e) => ((IPluginForm)Activator.CreateInstance(toolType)).Execute());
            if (tool is IDisposable) ((IDisposable)tool).Dispose();
        }

        private void ShowTables()
        {
            Tabs.TabPages.Clear();
            foreach (DataTable table in Edd.Tables)
            {
                var page = new TabPage(table.TableName) { Name = table.TableName };
                page.Controls.Add(new DataGridView { Dock = DockStyle.Fill, DataSource = table });
                Tabs.TabPages.Add(page);
            }
        }
    }
}
