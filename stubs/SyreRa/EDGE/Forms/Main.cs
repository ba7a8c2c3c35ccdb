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
            Edd = new EddFormatDefinition(xsd);
            Text = "EDGE - " + Edd.Name;
            ShowTables();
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

        // Host services the tab forms call.
        public readonly ucLocationChooser LocationChooser = new ucLocationChooser { Dock = DockStyle.Left, Width = 160 };
        public readonly ucTaskChooserMini TaskChooser = new ucTaskChooserMini();
        public string EddFile { get; set; }

        public IApplicationComponentLocationChooser GetLocationChooser() { return LocationChooser; }
        public IApplicationComponentTaskChooser GetTaskChooser() { return TaskChooser; }

        public void MaximizeRestore() { WindowState = WindowState == FormWindowState.Maximized ? FormWindowState.Normal : FormWindowState.Maximized; }

        /// <summary>Writes the EDD (the format's data set) to its file, asking for one the first time.</summary>
        public void SaveExistingEdd()
        {
            if (EddFile == null)
                using (var dialog = new SaveFileDialog { Filter = "EDD (*.xml)|*.xml" })
                    if (dialog.ShowDialog(this) == DialogResult.OK) EddFile = dialog.FileName; else return;
            Edd.WriteXml(EddFile, XmlWriteMode.IgnoreSchema);
        }

        /// <summary>A value of one tab for the open format, kept in the user options.</summary>
        public void SetValueForFormatTab(ref ITabForm form, string name, string value)
        {
            new UserOptions(form.Name, SyreRa.Common.CurrentUser.GetCurrentUser()).SetValue(Edd.Name + "|" + name, value);
        }

        public string GetValueForFormatTab(ref ITabForm form, string name, string defaultValue)
        {
            string value = new UserOptions(form.Name, SyreRa.Common.CurrentUser.GetCurrentUser()).GetValue(Edd.Name + "|" + name);
            return value.Length > 0 ? value : defaultValue;
        }
    }
}
