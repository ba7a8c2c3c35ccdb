// Stand-in for the host's main window: a tab area with File and Tools menus, opened on a format
// folder; one tab per EDD table, each an editable grid.
using System;
using System.IO;
using System.Linq;
using System.Collections.Generic;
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

        public Format Format { get; private set; } = new Format();
        private readonly ucTaskChooserMini _taskChooser = new ucTaskChooserMini { Dock = DockStyle.Top };
        private readonly ucLocationChooser _locationChooser = new ucLocationChooser { Dock = DockStyle.Left, Width = 150 };
        private readonly IntelligentBar _intelligentBar = new IntelligentBar { Dock = DockStyle.Bottom, Height = 60 };
        public IApplicationComponentTaskChooser GetTaskChooser() { return _taskChooser; }
        public IApplicationComponentLocationChooser GetLocationChooser() { return _locationChooser; }
        public IntelligentBar GetIntelligentBar() { return _intelligentBar; }
        /// <summary>The selected task code, upper case and trimmed (empty when none).</summary>
        public static string GetNormalizedTaskCode() { var c = _instance == null ? null : _instance._taskChooser.GetTaskCode(); return (c ?? "").Trim().ToUpperInvariant(); }
        private static string TabKey(ITabForm form, string name) { return (_instance.Edd == null ? "" : _instance.Edd.Name) + "_" + form.Name + "_" + name; }
        /// <summary>Per-format, per-tab setting, kept in the user's settings.</summary>
        public void SetValueForFormatTab(ref ITabForm form, string name, string value) { SyreRa.Common.CurrentUser.GetCurrentUser().SetValue(TabKey(form, name), value); }
        public string GetValueForFormatTab(ref ITabForm form, string name, string defaultValue) { return SyreRa.Common.CurrentUser.GetCurrentUser().GetValue(TabKey(form, name), defaultValue); }
        /// <summary>Asks for an EDD file and opens it.</summary>
        public void OpenEddDialog() { }
        /// <summary>Saves the EDD to its file.</summary>
        public void SaveEdd() { }
    }
}
