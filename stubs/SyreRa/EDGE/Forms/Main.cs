// Stand-in for the host's main window: a tab area with File and Tools menus, opened on a format
// folder; one tab per EDD table, each an editable grid.
using System;
using System.IO;
using System.Linq;
using System.Collections.Generic;
using System.Reflection;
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
            OpenFormatInfo();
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

        public FormatInfoEQEDD FormatInfo { get; private set; }
        public List<ITabForm> TabForms { get; } = new List<ITabForm>();

        /// <summary>The format's info class: a FormatInfoEQEDD subclass in the program's assemblies.</summary>
        private static Type FindFormatInfoType()
        {
            foreach (string dll in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
                try { Assembly.LoadFrom(dll); } catch (BadImageFormatException) { }
            return AppDomain.CurrentDomain.GetAssemblies().Where(a => !a.IsDynamic)
                .SelectMany(a => { try { return a.GetTypes(); } catch (ReflectionTypeLoadException e) { return e.Types.Where(t => t != null).ToArray(); } })
                .FirstOrDefault(t => typeof(FormatInfoEQEDD).IsAssignableFrom(t) && t != typeof(FormatInfoEQEDD) && !t.IsAbstract);
        }

        /// <summary>Runs a tab's handler; a failing tab writes its error to the message bar.</summary>
        private void Call(ITabForm tab, string what, Action action)
        {
            try { action(); }
            catch (Exception ex) { _intelligentBar.AddLine(tab.Name + " " + what + ": " + ex.GetType().Name + ": " + ex.Message); Console.Error.WriteLine(tab.Name + " " + what + ": " + ex); }
        }

        /// <summary>Creates the format info, one tab per name it can create (tab order first), and
        /// hands every tab the format and the EDD.</summary>
        private void OpenFormatInfo()
        {
            Controls.Add(_locationChooser);
            Controls.Add(_taskChooser);
            Controls.Add(_intelligentBar);
            Format.Edd = Edd;
            Format.Rvf = Edd.package;
            Type type = FindFormatInfoType();
            if (type == null) return;
            FormatInfo = (FormatInfoEQEDD)Activator.CreateInstance(type);
            FormatInfo.Format = Format;
            Format.FormatInfo = FormatInfo;
            if (Edd.Tables.Contains(FormatInfo.GetLocationTableKey())) _locationChooser.DataSource = new DataView(Edd.Tables[FormatInfo.GetLocationTableKey()]);
            var provider = FormatInfo as IFormatInfoTabProvider;
            var names = FormatInfo.GetTabOrder().Concat(provider == null ? new List<string>() : provider.GetITabNames()).Distinct().ToList();
            int index = 0;
            foreach (string name in names)
            {
                if (provider == null || !provider.CanCreateITabForm(name)) continue;
                ITabForm tab = null;
                try { tab = provider.CreateITabForm(name); }
                catch (Exception ex) { _intelligentBar.AddLine(name + ": " + ex.GetType().Name + ": " + ex.Message); }
                if (tab == null) continue;
                Form form = tab.Form ?? tab as Form;
                form.TopLevel = false;
                form.FormBorderStyle = FormBorderStyle.None;
                form.Dock = DockStyle.Fill;
                var page = new TabPage(Format.Config.GetTabCaption(name)) { Name = name, Tag = tab };
                page.Controls.Add(form);
                form.Visible = true;
                Tabs.TabPages.Insert(index++, page);
                TabForms.Add(tab);
            }
            var fe = new EventArgsFormat(Format);
            var ee = new EventArgsEdd(Edd, Format.Rvf);
            FormatInfo.Handler_AfterFormatOpened(this, fe);
            foreach (ITabForm tab in TabForms) Call(tab, "AfterFormatOpened", () => tab.Handler_AfterFormatOpened(this, fe));
            foreach (ITabForm tab in TabForms) Call(tab, "BeforeEddOpen", () => tab.Handler_BeforeEddOpen(this, ee));
            foreach (ITabForm tab in TabForms) Call(tab, "AfterEddOpen", () => tab.Handler_AfterEddOpen(this, ee));
            Tabs.Selected += (s, e) =>
            {
                var selected = e.TabPage == null ? null : e.TabPage.Tag as ITabForm;
                foreach (ITabForm tab in TabForms) Call(tab, "AfterTabSelected", () => tab.Handler_AfterTabSelected(this, selected));
            };
            _locationChooser.SelectedIndexChanged += (s, e) =>
            {
                foreach (ITabForm tab in TabForms) Call(tab, "AfterLocationSelected", () => tab.Handler_AfterLocationSelected(this, _locationChooser));
            };
            _taskChooser.AfterTaskSelected += (s, e) =>
            {
                foreach (ITabForm tab in TabForms) Call(tab, "AfterTaskFilterChanged", () => tab.Handler_AfterTaskFilterChanged(this, new EventArgsTaskFilter()));
            };
            if (Tabs.TabPages.Count > 0) { Tabs.SelectedIndex = 0; var first = Tabs.TabPages[0].Tag as ITabForm; foreach (ITabForm tab in TabForms) Call(tab, "AfterTabSelected", () => tab.Handler_AfterTabSelected(this, first)); }
        }
    }
}
