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
            menu.Items.Add(EditMenu);
            menu.Items.Add(ToolsMenu);
            var taskCodes = new ToolStripMenuItem("Trigger task code generator") { CheckOnClick = true }; // an EDGE option
            taskCodes.CheckedChanged += (s, e) => OptionsEdge.GetInstance().Trigger_Task_Code_Generator = taskCodes.Checked;
            ToolsMenu.DropDownItems.Add(taskCodes);
            AddEddCommands();
            AddSignSubmitCommand();
            AddRecordCommands();
            AddLiteCommand();
            AddImportCommand();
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
            Format = new Format(FormatFolder);
            Format.Edd = Edd = NewEdd(xsd);
            SyreRa.EDGE.Extra.Constants.FORMAT_INFO.Format = Format;
            Text = "EDGE - " + Edd.Name;
            ShowTables();
            ShowTabForms();
        }

        /// <summary>Opens the format again from its folder (after its files changed).</summary>
        public bool ReopenFormat(bool backup, bool quiet) { OpenFormat(FormatFolder); return Format != null; }

        public System.Collections.Generic.List<string> GetTabNames() { return Tabs.TabPages.Cast<TabPage>().Select(p => p.Name).Distinct().ToList(); }

        public void RefreshCurrentUser() { SyreRa.EDGE.Format.RefreshCurrentUser(); }

        /// <summary>Lists a plug-in command in the Tools menu; each click runs a new instance of it.</summary>
        public void AddTool(Type toolType)
        {
            var tool = (IPluginForm)Activator.CreateInstance(toolType);
            ToolsMenu.DropDownItems.Add(tool.GetName(), tool.GetImage(), (s, e) => ((IPluginForm)Activator.CreateInstance(toolType)).Execute());
            if (tool is IDisposable) ((IDisposable)tool).Dispose();
        }

        /// <summary>One tab per EDD table (after the tab forms), each an editable grid.</summary>
        private void ShowTables()
        {
            foreach (var page in Tabs.TabPages.Cast<TabPage>().Where(p => !(p.Tag is ITabForm) && p != HomeTab).ToList()) Tabs.TabPages.Remove(page);
            foreach (DataTable table in Edd.Tables)
            {
                var page = new TabPage(table.TableName) { Name = table.TableName };
                var grid = new DataGridView { Dock = DockStyle.Fill, DataSource = table, AllowUserToAddRows = false };
                // a new-row line only while shown: Mono adds a blank row to a grid whose last row is removed
                grid.VisibleChanged += (s, e) => grid.AllowUserToAddRows = grid.Visible;
                page.Controls.Add(GridHooks(ErrorCells(grid)));
                Tabs.TabPages.Add(page);
            }
        }

        // Host services the tab forms call.
        public readonly ucLocationChooser LocationChooser = new ucLocationChooser { Dock = DockStyle.Left, Width = 160 };
        public readonly ucTaskChooserMini TaskChooser = new ucTaskChooserMini();
        private string _eddFile;
        public string EddFile { get { return _eddFile; } set { _eddFile = value; ShowHome(); } }

        /// <summary>The host's own Home page (named "Home" in a format's tab order): the format and the open EDD.</summary>
        public readonly TabPage HomeTab = new TabPage("Home") { Name = "Home" };
        private void ShowHome()
        {
            if (HomeTab.Controls.Count == 0) HomeTab.Controls.Add(new Label { Dock = DockStyle.Fill, Padding = new Padding(12) });
            HomeTab.Controls[0].Text = "Format: " + (Format == null ? "" : Format.FormatName + " (" + FormatFolder + ")") + "\n\nEDD: " + (EddFile ?? "new, not saved");
        }

        public IApplicationComponentLocationChooser GetLocationChooser() { return LocationChooser; }
        public IApplicationComponentTaskChooser GetTaskChooser() { return TaskChooser; }
        /// <summary>The selected task code, upper case and trimmed (empty when none).</summary>
        public static string GetNormalizedTaskCode() { var c = _instance == null ? null : _instance.TaskChooser.GetTaskCode(); return (c ?? "").Trim().ToUpperInvariant(); }

        public void MaximizeRestore() { WindowState = WindowState == FormWindowState.Maximized ? FormWindowState.Normal : FormWindowState.Maximized; }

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

        // Tabs: one per name of the format info's GetTabOrder()/GetITabNames() and of the format config's ITab list, made by CreateITabForm, else
        // the registered tab form (registered by assembly) of that Name, else by CreateITabForm; shown before the table grids.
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
                LocationChooser.SelectedIndexChanged += (s, e) => { foreach (var tab in TabForms) Call(tab, "AfterLocationSelected", () => tab.Handler_AfterLocationSelected(this, LocationChooser)); };
                TaskChooser.SelectedIndexChanged += (s, e) => { foreach (var tab in TabForms) Call(tab, "AfterTaskFilterChanged", () => tab.Handler_AfterTaskFilterChanged(this, new EventArgsTaskFilter())); };
                bar.Items.Add(DataStatus); LocationChooser.SelectedIndexChanged += (s, e) => EvaluateDataStatus(); Tabs.SelectedIndexChanged += (s, e) => EvaluateDataStatus();
            }
            FillChoosers();
            TabForms.Clear();
            var tablePages = Tabs.TabPages.Cast<TabPage>().Where(p => !(p.Tag is ITabForm) && p != HomeTab).ToArray();
            Tabs.TabPages.Clear();
            var provider = Format.FormatInfo as IFormatInfoTabProvider;
            var names = Format.FormatInfo.GetTabOrder().Concat(provider == null ? new List<string>() : provider.GetITabNames()).Concat(Format.Config.Tables["ITab"].Rows.Cast<DataRow>().Select(r => r["name"] as string)).Distinct();
            foreach (string name in names)
            {
                if (name == HomeTab.Name) { ShowHome(); Tabs.TabPages.Add(HomeTab); continue; }
                ITabForm tab = null;
                try { tab = provider != null && provider.CanCreateITabForm(name) ? provider.CreateITabForm(name) : CreateTabForm(name) ?? (provider == null ? null : provider.CreateITabForm(name)); }
                catch (Exception ex) { GetIntelligentBar().AddLine(name + ": " + ex.GetType().Name + ": " + ex.Message); }
                if (tab == null) continue;
                var form = tab.Form ?? tab as Form;
                form.TopLevel = false;
                form.FormBorderStyle = FormBorderStyle.None;
                form.Dock = DockStyle.Fill;
                var page = new TabPage(Format.Config.GetTabCaption(name)) { Name = name, Tag = tab };
                page.Controls.Add(form);
                Tabs.TabPages.Add(page);
                form.Show();
                TabForms.Add(tab);
            }
            Tabs.TabPages.AddRange(tablePages);
            var edd = new EventArgsEdd(Edd, Format.Rvf);
            _opening = true;
            Tabs.SelectedIndex = -1;
            var fe = new EventArgsFormat(Format);
            Format.FormatInfo.Handler_AfterFormatOpened(this, fe);
            foreach (TabPage page in Tabs.TabPages)
            {
                var tab = page.Tag as ITabForm;
                if (tab == null) continue;
                Tabs.SelectedTab = page;
                Call(tab, "AfterFormatOpened", () => tab.Handler_AfterFormatOpened(this, fe));
            }
            foreach (var tab in TabForms) Call(tab, "BeforeEddOpen", () => tab.Handler_BeforeEddOpen(this, edd));
            foreach (var tab in TabForms) Call(tab, "AfterEddOpen", () => tab.Handler_AfterEddOpen(this, edd));
            if (Tabs.TabCount > 0) Tabs.SelectedIndex = 0;
            _opening = false;
            TabSelected();
        }

        private bool _opening;

        /// <summary>The location chooser lists the EDD's locations (following its table), the task chooser its tasks.</summary>
        private void FillChoosers()
        {
            var locations = Edd.Tables.Contains(Format.FormatInfo.GetLocationTableKey()) ? Edd.Tables[Format.FormatInfo.GetLocationTableKey()] : null;
            LocationChooser.Fill(locations, Format.FormatInfo.GetLocationColKey());
            if (locations != null) locations.RowChanged += (s, e) => { if (e.Action == DataRowAction.Add) LocationChooser.Fill(locations, Format.FormatInfo.GetLocationColKey()); else LocationChooser.UpdateDataStatus(e.Row); };
            TaskChooser.Fill(Edd);
        }

        /// <summary>Runs a tab's handler; a failing tab writes its error to the message bar.</summary>
        private void Call(ITabForm tab, string what, Action action)
        {
            try { action(); }
            catch (Exception ex) { GetIntelligentBar().AddLine(tab.Name + " " + what + ": " + ex.GetType().Name + ": " + ex.Message); Console.Error.WriteLine(tab.Name + " " + what + ": " + ex); }
        }

        private void TabSelected()
        {
            if (_opening) return;
            var selected = Tabs.SelectedTab == null ? null : Tabs.SelectedTab.Tag as ITabForm;
            LocationChooser.ErrorTab = selected as SyreRa.EDGE.Data.IProxyTable; // the locations the tab has errors at are marked
            if (selected != null) foreach (var tab in TabForms) Call(tab, "AfterTabSelected", () => tab.Handler_AfterTabSelected(this, selected));
        }

        // Members the format's handler calls.
        private readonly EdpOptions _edpOptions = new EdpOptions();
        private IntelligentBar _intelligentBar;

        private bool _eddModified;
        /// <summary>Set by the format's handler as the EDD changes, cleared on New, Open and Save; the title marks a modified EDD with " *".</summary>
        public bool EddModified
        {
            get { return _eddModified; }
            set { _eddModified = value; string title = Text.EndsWith(" *") ? Text.Substring(0, Text.Length - 2) : Text; if (Text != title + (value ? " *" : "")) Text = title + (value ? " *" : ""); }
        }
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
            return Tabs.SelectedTab == null ? null : Tabs.SelectedTab.Tag as ITabForm;
        }

        // Data status and snapshots of the selected tab for the selected location (by the tab's
        // GetTabDataRows / EvaluateErrorCounter / EvaluateRowCounters / GetImagesToPrint / GetStreamsToPrint).
        public readonly ToolStripLabel DataStatus = new ToolStripLabel();

        private object CallTab(ITabForm tab, string method, object[] args)
        {
            var m = tab == null ? null : tab.GetType().GetMethod(method);
            return m == null ? null : m.Invoke(tab, args);
        }

        /// <summary>Shows the selected tab's row counts and errors for the one selected location.</summary>
        public void EvaluateDataStatus()
        {
            var locations = LocationChooser.GetSelectedLocations();
            var tab = GetSelectedITabForm();
            var rows = locations.Count == 1 ? CallTab(tab, "GetTabDataRows", new object[] { TaskChooser.GetTasks(), locations[0] }) as List<DataRow> : null;
            if (rows == null) { DataStatus.Text = ""; return; }
            var errors = new object[] { rows, 0 };
            var counts = new object[] { rows, 0, 0, 0 };
            CallTab(tab, "EvaluateErrorCounter", errors);
            CallTab(tab, "EvaluateRowCounters", counts);
            DataStatus.Text = string.Format("SPM {0}  SPM in EDD {1}  ad hoc {2}  errors {3}", counts[1], counts[2], counts[3], errors[1]);
        }

        /// <summary>Saves the selected tab's snapshot images (or image streams) of the selected location into the folder.</summary>
        public List<string> SaveSnapshots(string folder)
        {
            var files = new List<string>();
            var locations = LocationChooser.GetSelectedLocations();
            var images = locations.Count == 1 ? CallTab(GetSelectedITabForm(), "GetImagesToPrint", new object[] { locations[0] }) as List<System.Drawing.Image> : null;
            foreach (var image in images ?? new List<System.Drawing.Image>())
            {
                files.Add(Path.Combine(folder, (string)image.Tag));
                image.Save(files[files.Count - 1], System.Drawing.Imaging.ImageFormat.Jpeg);
            }
            var streams = locations.Count == 1 ? CallTab(GetSelectedITabForm(), "GetStreamsToPrint", new object[] { locations[0] }) as List<Extra.Helpers.TagMemoryStream> : null;
            foreach (var stream in streams ?? new List<Extra.Helpers.TagMemoryStream>())
            {
                files.Add(Path.Combine(folder, stream.FileName + "." + OptionsEdge.GetInstance().EdpDefaultImageType.ToString().ToLower()));
                File.WriteAllBytes(files[files.Count - 1], stream.ToArray());
            }
            return files;
        }
    }
}
