// Stand-in for the host's base of the ribbon tab forms: a ribbon (toolbars manager and dock areas) over a fill panel, with the standard commands.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinToolbars;
using SyreRa.EDGE.Data;
using SyreRa.EDGE.Forms;
namespace SyreRa.EDGE.BaseForms.Forms
{
    public class BaseFormMenu : Form
    {
        public enum MenuActions { signature, audio, sketch, gridSelectAll, gridSelectInvert, gridSelection, gridSelectionElectsAll, gridSelectionInvert, gridSelectionNone, Attach_Photo, Sign_Delete_Sign, Sign_Form, View_no_Pictures }
        public delegate void CustomMenuActionExecutedEventHandler(object sender, ToolBase tool);
        public delegate void StandardMenuActionExecutedEventHandler(object sender, MenuActions action);
        protected IContainer components = new Container();
        protected UltraPanel BaseFormMenu_Fill_Panel;
        protected UltraToolbarsDockArea _BaseForm_Toolbars_Dock_Area_Top, _BaseForm_Toolbars_Dock_Area_Bottom, _BaseForm_Toolbars_Dock_Area_Left, _BaseForm_Toolbars_Dock_Area_Right;
        protected UltraToolbarsManager ToolBarManager;
        protected HelpProvider helpProvider = new HelpProvider();
        protected ToolBase FileTool = new ButtonTool("attachments_file");
        private readonly RibbonTab _tab = new RibbonTab("Home");
        // the lite toolbar: its message and the command adding the tab's items to the lite export
        private readonly ToolStrip _lite = new ToolStrip { Dock = DockStyle.Bottom, Visible = false };
        private readonly ToolStripLabel _message = new ToolStripLabel();
        public event CustomMenuActionExecutedEventHandler CustomMenuActionExecuted;
        public event StandardMenuActionExecutedEventHandler StandardMenuActionExecuted;

        public BaseFormMenu()
        {
            ToolBarManager = new UltraToolbarsManager(components) { DockWithinContainer = this };
            ToolBarManager.Ribbon.NonInheritedRibbonTabs.Add(_tab);
            _tab.Groups.Add(new RibbonGroup("Sensors"));
            ToolBarManager.Tools.Add(new PopupMenuTool("Configuration_Options"));
            foreach (MenuActions a in Enum.GetValues(typeof(MenuActions))) AddTool(new ButtonTool(a.ToString()), "Grid");
            ToolBarManager.ToolClick += (s, e) =>
            {
                MenuActions a;
                if (Enum.TryParse(e.Tool.Key, out a)) RaiseEventFor(a);
                else CustomMenuActionExecuted?.Invoke(this, e.Tool);
            };
            BaseFormMenu_Fill_Panel = new UltraPanel { Dock = DockStyle.Fill };
            _BaseForm_Toolbars_Dock_Area_Top = new UltraToolbarsDockArea { DockedPosition = DockedPosition.Top, ToolbarsManager = ToolBarManager };
            _BaseForm_Toolbars_Dock_Area_Bottom = new UltraToolbarsDockArea { DockedPosition = DockedPosition.Bottom, ToolbarsManager = ToolBarManager };
            _BaseForm_Toolbars_Dock_Area_Left = new UltraToolbarsDockArea { DockedPosition = DockedPosition.Left, ToolbarsManager = ToolBarManager };
            _BaseForm_Toolbars_Dock_Area_Right = new UltraToolbarsDockArea { DockedPosition = DockedPosition.Right, ToolbarsManager = ToolBarManager };
            Controls.Add(BaseFormMenu_Fill_Panel);
            _lite.Items.Add(_message);
            _lite.Items.Add("Add to export", null, (s, e) => ((ITabExporterLite)this).Handler_LiteToolbar_AddItemsToExport(this));
            Controls.Add(_lite);
            Controls.Add(_BaseForm_Toolbars_Dock_Area_Top);
        }
        public void AddTool(ToolBase tool, string groupCaption)
        {
            RibbonGroup g = _tab.Groups[groupCaption];
            if (g == null) { g = new RibbonGroup(groupCaption); _tab.Groups.Add(g); }
            if (!ToolBarManager.Tools.Exists(tool.Key)) ToolBarManager.Tools.Add(tool);
            g.Tools.Add(tool);
        }
        public void AddTool(ToolBase tool, PopupMenuTool popup) { if (!ToolBarManager.Tools.Exists(tool.Key)) ToolBarManager.Tools.Add(tool); if (popup != null) popup.Tools.Add(tool); }
        public void HideTool(MenuActions action, bool visible) { var t = ToolBarManager.Tools[action.ToString()]; if (t != null) t.SharedProps.Visible = visible; }
        public void RaiseEventFor(MenuActions action) { StandardMenuActionExecuted?.Invoke(this, action); }
        public void SetToolbarVisibility(bool visible) { _lite.Visible = visible; }
        public void SetToolbarMessageInfo(string text) { _message.Text = text; }
        public virtual void UpdateMenu() { }
        public string GetFormKey() { return GetType().Name; }

        public static void loadEdd() { Main.GetInstance().OpenEddDialog(); }
        public static void saveEdd() { Main.GetInstance().SaveExistingEdd(); }
        public static void MaxRestore() { var m = Main.GetInstance(); m.WindowState = m.WindowState == FormWindowState.Maximized ? FormWindowState.Normal : FormWindowState.Maximized; }
        public static void SelectLocation(Form form) { }
        public static void PrintConfig(Form form) { new PageSetupDialog { PageSettings = new System.Drawing.Printing.PageSettings() }.ShowDialog(form); }
        private static DataRow AttachTo(Format format, DataRow parentRow, DataRow extraData, string fileName)
        {
            var fif = format.FormatInfo as IFormatInfoFile;
            if (fif == null || parentRow == null) return null;
            DataRow file = fif.AddFileRow(ref parentRow, ref extraData);
            file[fif.GetColumnFileName()] = fileName;
            return file;
        }
        /// <summary>Attaches a file chosen by the user to the row.</summary>
        public static void AttachFile(ToolBase tool, Format format, DataRow row)
        {
            using (var d = new OpenFileDialog())
                if (d.ShowDialog() == DialogResult.OK) AttachTo(format, row, null, Path.GetFileName(d.FileName));
        }
        public static void AttachVoice(ToolBase tool, Format format, DataRow parentRow, DataRow extraData, string fileName) { AttachTo(format, parentRow, extraData, fileName); }
        public static void AttachVoice(ToolBase tool, Format format, DataRow row, string fileName) { AttachTo(format, row, null, fileName); }
        public static void AttachSketch(ToolBase tool, Format format, DataRow row, string name, int width, int height) { AttachTo(format, row, null, name); }
        public static void AttachPhoto(ToolBase tool, Format format, DataRow row, Control ctl, string name) { AttachTo(format, row, null, name); }
        public static void UpdateProxyMenu(Form form) { }
        public static void UpdateFormOptionsTool(ToolBase tool) { }
        public static void UpdateFileTool(UltraToolbarsManager tbm, Format format, DataTableProxyMulti proxy) { }
        public static void UpdateFormMenu(Form form, Control signaturePanel, Control printPanel, UltraToolbarsManager tbm, Format format, DataRow locationRow, DataRow recordRow, string rowIdColumn, bool flag1, bool flag2) { }
        public static void SetSensorRibbon(string caption, RibbonGroup group, UltraToolbarsManager tbm) { if (group != null) group.Caption = caption; }
        public static void DeleteSignatures(Form form, Control signaturePanel, Control printPanel, DataRow row, string rowIdColumn, ToolBase tool) { signaturePanel.Controls.Clear(); }
        public static void Sign(Form form, Control signaturePanel, Control printPanel, DataRow row, string rowIdColumn, ToolBase tool) { signaturePanel.Controls.Add(new Label { Text = Environment.UserName + " " + DateTime.Now, AutoSize = true }); }
        /// <summary>True when the format's EDD has every table.</summary>
        public static bool CheckCompatibleFormat(Format format, List<string> tables) { return format != null && format.Edd != null && tables.All(t => format.Edd.Tables.Contains(t)); }
    }
}
