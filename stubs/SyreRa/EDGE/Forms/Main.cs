// Stand-in for the host's main window: a tab area with File and Tools menus, opened on a format
// folder; one tab per EDD table, each an editable grid.
using System;
using System.IO;
using System.Linq;
using System.Data;
using System.Windows.Forms;
using SyreRa.EDP;
using System.Collections.Generic;
using System.Reflection;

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
            ToolsMenu.DropDownItems.Add("&Snapshot", null, (s, e) => MessageBox.Show(this, string.Join("\n", SaveSnapshots(Path.GetTempPath())), "Snapshot"));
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
            Format = new Format(xsd, Path.GetFileNameWithoutExtension(xsd), this, Path.ChangeExtension(xsd, ".rvf"));
            Edd = Format.Edd;
            SyreRa.EDGE.Extra.Constants.FORMAT_INFO.Format = Format;
            Text = "EDGE - " + Edd.Name;
            ShowTables();
            ShowTabForms();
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
            var args = new EventArgsEdd(Edd, Format.Rvf);
            foreach (var tab in TabForms) tab.Handler_BeforeEddSave(this, args);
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

        // Tab forms: registered by assembly, made by Name, shown as tabs before the table grids.
        private readonly List<Type> _tabFormTypes = new List<Type>();
        public readonly List<ITabForm> TabForms = new List<ITabForm>();
        public Format Format { get; private set; }

        /// <summary>Registers the assembly's tab forms (forms implementing ITabForm).</summary>
        public void RegisterTabForms(Assembly assembly)
        {
            _tabFormTypes.AddRange(assembly.GetTypes().Where(t => typeof(ITabForm).IsAssignableFrom(t) && typeof(Form).IsAssignableFrom(t) && !t.IsAbstract && t.GetConstructor(Type.EmptyTypes) != null));
        }

        /// <summary>Makes the registered tab form of that Name (null if none).</summary>
        public ITabForm CreateTabForm(string name)
        {
            var type = _tabFormTypes.FirstOrDefault(t => t.Name == name);
            var tab = type == null ? null : (ITabForm)Activator.CreateInstance(type);
            return tab != null && tab.Name == name ? tab : null;
        }

        /// <summary>Shows a tab per registered form and tells each, while it is shown, that the format
        /// opened, then that the EDD (the format's data set) opens, then which tab is selected.</summary>
        private void ShowTabForms()
        {
            if (!Controls.Contains(LocationChooser))
            {
                var bar = new ToolStrip();
                bar.Items.Add(new ToolStripLabel("Task:"));
                bar.Items.Add(new ToolStripControlHost(TaskChooser));
                Controls.Add(LocationChooser);
                Controls.Add(bar);
                Controls.SetChildIndex(Tabs, 0);
                Controls.SetChildIndex(LocationChooser, 1);
                Controls.SetChildIndex(bar, 2);
                Controls.SetChildIndex(MainMenuStrip, 3);
                Tabs.SelectedIndexChanged += (s, e) => TabSelected();
                LocationChooser.SelectedIndexChanged += (s, e) => { foreach (var tab in TabForms) tab.Handler_AfterLocationSelected(this, LocationChooser); };
                TaskChooser.SelectedIndexChanged += (s, e) => { foreach (var tab in TabForms) tab.Handler_AfterTaskFilterChanged(this, new EventArgsTaskFilter()); };
                bar.Items.Add(DataStatus); LocationChooser.SelectedIndexChanged += (s, e) => EvaluateDataStatus(); Tabs.SelectedIndexChanged += (s, e) => EvaluateDataStatus();
            }
            var locations = Edd.Tables.Contains(Format.FormatInfo.GetLocationTableKey()) ? Edd.Tables[Format.FormatInfo.GetLocationTableKey()] : null;
            LocationChooser.Fill(locations, Format.FormatInfo.GetLocationColKey());
            if (locations != null) locations.RowChanged += (s, e) => { if (e.Action == DataRowAction.Add) LocationChooser.Fill(locations, Format.FormatInfo.GetLocationColKey()); else LocationChooser.UpdateDataStatus(e.Row); };
            TaskChooser.Fill(Edd);
            TabForms.Clear();
            var tablePages = Tabs.TabPages.Cast<TabPage>().ToArray();
            Tabs.TabPages.Clear();
            foreach (var type in _tabFormTypes)
            {
                var tab = CreateTabForm(type.Name);
                if (tab == null) continue;
                var form = tab.Form;
                form.TopLevel = false;
                form.FormBorderStyle = FormBorderStyle.None;
                form.Dock = DockStyle.Fill;
                var page = new TabPage(Format.Config.GetTabCaption(tab.Name)) { Name = tab.Name };
                page.Controls.Add(form);
                Tabs.TabPages.Add(page);
                form.Show();
                TabForms.Add(tab);
            }
            Tabs.TabPages.AddRange(tablePages);
            var edd = new EventArgsEdd(Edd, Format.Rvf);
            _opening = true;
            Tabs.SelectedIndex = -1;
            foreach (var tab in TabForms)
            {
                Tabs.SelectedTab = Tabs.TabPages[tab.Name];
                tab.Handler_AfterFormatOpened(this, new EventArgsFormat(Format));
            }
            foreach (var tab in TabForms) tab.Handler_BeforeEddOpen(this, edd);
            foreach (var tab in TabForms) tab.Handler_AfterEddOpen(this, edd);
            if (Tabs.TabCount > 0) Tabs.SelectedIndex = 0;
            _opening = false;
            TabSelected();
        }

        private bool _opening;

        private void TabSelected()
        {
            if (_opening) return;
            var selected = TabForms.FirstOrDefault(t => Tabs.SelectedTab != null && t.Name == Tabs.SelectedTab.Name);
            if (selected != null) foreach (var tab in TabForms) tab.Handler_AfterTabSelected(this, selected);
        }

        // Members the format's handler calls.
        private readonly EdpOptions _edpOptions = new EdpOptions();
        private IntelligentBar _intelligentBar;

        public bool EddModified { get; set; }
        public EdpOptions GetEdpOptions() { return _edpOptions; }
        public Probes.ProbeManager GetProbeManager() { return new Probes.ProbeManager(); }
        public Format GetFormat() { return Format; }

        public IntelligentBar GetIntelligentBar()
        {
            if (_intelligentBar == null) { _intelligentBar = new IntelligentBar(); Controls.Add(_intelligentBar); }
            return _intelligentBar;
        }

        public List<ITabForm> GetTabs() { return new List<ITabForm>(TabForms); }

        public ITabForm GetSelectedITabForm()
        {
            return TabForms.FirstOrDefault(t => Tabs.SelectedTab != null && t.Name == Tabs.SelectedTab.Name);
        }

        // Data status and snapshots of the selected tab for the selected location (by the tab's
        // GetTabDataRows / EvaluateErrorCounter / EvaluateRowCounters / GetImagesToPrint).
        public readonly ToolStripLabel DataStatus = new ToolStripLabel();

        private object Call(ITabForm tab, string method, object[] args)
        {
            var m = tab == null ? null : tab.GetType().GetMethod(method);
            return m == null ? null : m.Invoke(tab, args);
        }

        /// <summary>Shows the selected tab's row counts and errors for the one selected location.</summary>
        public void EvaluateDataStatus()
        {
            var locations = LocationChooser.GetSelectedLocations();
            var tab = GetSelectedITabForm();
            var rows = locations.Count == 1 ? Call(tab, "GetTabDataRows", new object[] { TaskChooser.GetTasks(), locations[0] }) as List<DataRow> : null;
            if (rows == null) { DataStatus.Text = ""; return; }
            var errors = new object[] { rows, 0 };
            var counts = new object[] { rows, 0, 0, 0 };
            Call(tab, "EvaluateErrorCounter", errors);
            Call(tab, "EvaluateRowCounters", counts);
            DataStatus.Text = string.Format("SPM {0}  SPM in EDD {1}  ad hoc {2}  errors {3}", counts[1], counts[2], counts[3], errors[1]);
        }

        /// <summary>Saves the selected tab's snapshot images of the selected location into the folder.</summary>
        public List<string> SaveSnapshots(string folder)
        {
            var files = new List<string>();
            var locations = LocationChooser.GetSelectedLocations();
            var images = locations.Count == 1 ? Call(GetSelectedITabForm(), "GetImagesToPrint", new object[] { locations[0] }) as List<System.Drawing.Image> : null;
            foreach (var image in images ?? new List<System.Drawing.Image>())
            {
                files.Add(Path.Combine(folder, (string)image.Tag));
                image.Save(files[files.Count - 1], System.Drawing.Imaging.ImageFormat.Jpeg);
            }
            return files;
        }
    }
}
