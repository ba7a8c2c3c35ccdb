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
    public partial class Main : Form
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
            AddEddCommands();
            AddImportCommand();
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
            Edd = NewEdd(xsd);
            Text = "EDGE - " + Edd.Name;
            ShowTables();
        }

        private void ShowTables()
        {
            Tabs.TabPages.Clear();
            foreach (DataTable table in Edd.Tables)
            {
                var page = new TabPage(table.TableName) { Name = table.TableName };
                page.Controls.Add(ErrorCells(new DataGridView { Dock = DockStyle.Fill, DataSource = table }));
                Tabs.TabPages.Add(page);
            }
        }
    
        // Members the format's handler calls.
        private readonly EdpOptions _edpOptions = new EdpOptions();
        private readonly LocationChooser _locationChooser = new LocationChooser();
        private TaskChooser _taskChooser;
        private IntelligentBar _intelligentBar;
        private Format _format;

        public bool EddModified { get; set; }
        public EdpOptions GetEdpOptions() { return _edpOptions; }
        public LocationChooser GetLocationChooser() { return _locationChooser; }
        public TaskChooser GetTaskChooser() { return _taskChooser ?? (_taskChooser = new TaskChooser(this)); }
        public Probes.ProbeManager GetProbeManager() { return new Probes.ProbeManager(); }

        public Format GetFormat()
        {
            if (_format == null || _format.Edd != Edd) _format = new Format { Folder = FormatFolder, Edd = Edd };
            return _format;
        }

        public IntelligentBar GetIntelligentBar()
        {
            if (_intelligentBar == null) { _intelligentBar = new IntelligentBar(); Controls.Add(_intelligentBar); }
            return _intelligentBar;
        }

        /// <summary>The tab forms shown in the tab pages.</summary>
        public System.Collections.Generic.List<ITabForm> GetTabs()
        {
            return Tabs.TabPages.Cast<TabPage>().SelectMany(p => p.Controls.OfType<ITabForm>()).ToList();
        }

        public ITabForm GetSelectedITabForm()
        {
            return Tabs.SelectedTab == null ? null : Tabs.SelectedTab.Controls.OfType<ITabForm>().FirstOrDefault();
        }
    }
}
