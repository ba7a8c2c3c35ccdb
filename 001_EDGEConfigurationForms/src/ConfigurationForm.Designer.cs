namespace EDGE_Configuration.Forms
{
    using System.Drawing;
    using System.Windows.Forms;
    using Infragistics.Win;
    using Infragistics.Win.Misc;
    using Infragistics.Win.UltraWinEditors;
    using Infragistics.Win.UltraWinGrid;
    using Infragistics.Win.UltraWinListView;
    using Infragistics.Win.UltraWinTree;
    using log4net;

    public partial class ConfigurationForm
    {
        private static readonly ILog _Log = LogManager.GetLogger(typeof(ConfigurationForm));

        /// <summary>
        /// Creates the controls: the section tree on the left, one panel per section on the right
        /// (tabs, format section, enumerations, captions, EDP export) and the format options and
        /// buttons at the bottom.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.ultraCalcManager1 = new Infragistics.Win.UltraWinCalcManager.UltraCalcManager(this.components);
            this.fontDialog1 = new FontDialog();
            this.SuspendLayout();

            // Section tree
            this._categoryUltraTree = new UltraTree { Name = "_categoryUltraTree", Dock = DockStyle.Left, Width = 220 };
            this._categoryUltraTree.Nodes.Add("Tabs", "Tabs");
            this._categoryUltraTree.Nodes.Add("Captions", "Captions");
            this._categoryUltraTree.Nodes.Add("EdpExport", "EDP Export");
            this._categoryUltraTree.Nodes.Add("FormatSections", "Format Sections");
            this._categoryUltraTree.Nodes.Add("Enum", "Enumerations");
            this._categoryUltraTree.AfterSelect += new AfterNodeSelectEventHandler(this.CategoryUltraTreeAfterSelect);

            // Bottom: format options and buttons
            this.panel_options = new Panel { Name = "panel_options", Dock = DockStyle.Bottom, Height = 40 };
            this.liveDataCheckBox = Add(this.panel_options, new CheckBox(), "liveDataCheckBox", "Live data", 10, 8, 100);
            this.upperCaseKeyValuesCheckBox = Add(this.panel_options, new CheckBox(), "upperCaseKeyValuesCheckBox", "Upper case key values", 115, 8, 180);
            this.importButton = Add(this.panel_options, new UltraButton(), "importButton", "Merge enumerations...", 300, 6, 150);
            this.configReplace = Add(this.panel_options, new UltraButton(), "configReplace", "Replace configuration...", 455, 6, 160);
            this.migrateAll = Add(this.panel_options, new UltraButton(), "migrateAll", "Migrate...", 620, 6, 90);
            this._saveUltraButton = Add(this.panel_options, new UltraButton(), "_saveUltraButton", "Save", 760, 6, 80);
            this._closeUltraButton = Add(this.panel_options, new UltraButton(), "_closeUltraButton", "Close", 845, 6, 80);
            this.liveDataCheckBox.CheckedChanged += new System.EventHandler(this.liveDataCheckBox_CheckedChanged);
            this.upperCaseKeyValuesCheckBox.CheckedChanged += new System.EventHandler(this.upperCaseKeyValuesCheckBox_CheckedChanged);
            this.importButton.Click += new System.EventHandler(this.importButton_Click);
            this.configReplace.Click += new System.EventHandler(this.configReplace_Click);
            this.migrateAll.Click += new System.EventHandler(this.migrateAll_Click);
            this._saveUltraButton.Click += new System.EventHandler(this.SaveUltraButtonClick);
            this._closeUltraButton.Click += new System.EventHandler(this.CloseUltraButtonClick);

            // Tabs section
            this._tabUltraPanel = Section("_tabUltraPanel");
            this.ultraGrid1 = new UltraGrid { Name = "ultraGrid1", Dock = DockStyle.Fill };
            this.groupBox3 = new GroupBox { Name = "groupBox3", Dock = DockStyle.Bottom, Height = 50, Visible = false };
            this.showButton = Add(this.groupBox3, new UltraButton(), "showButton", "Show all", 10, 18, 90);
            this.hideButton = Add(this.groupBox3, new UltraButton(), "hideButton", "Hide all", 105, 18, 90);
            this.ultraButton_ignoreError = Add(this.groupBox3, new UltraButton(), "ultraButton_ignoreError", "Ignored errors...", 200, 18, 130);
            this.showButton.Visible = this.hideButton.Visible = false;
            this._tabUltraPanel.Controls.Add(this.ultraGrid1);
            this._tabUltraPanel.Controls.Add(this.groupBox3);
            this.ultraGrid1.AfterRowUpdate += new RowEventHandler(this.ultraGrid1_AfterRowUpdate);
            this.ultraGrid1.BeforeCellActivate += new CancelableCellEventHandler(this.ultraGrid1_BeforeCellActivate);
            this.ultraGrid1.InitializeLayout += new InitializeLayoutEventHandler(this.ultraGrid1_InitializeLayout);
            this.ultraGrid1.CellChange += new CellEventHandler(this.ultraGrid1_CellChange);
            this.showButton.Click += new System.EventHandler(this.showButton_Click);
            this.hideButton.Click += new System.EventHandler(this.hideButton_Click);
            this.ultraButton_ignoreError.Click += new System.EventHandler(this.ultraButton_ignoreError_Click);

            // Format section: columns and document files of one EDD table
            this.ultraPanel1 = Section("ultraPanel1");
            this.tabControl1 = new TabControl { Name = "tabControl1", Dock = DockStyle.Fill };
            this.tabPage1 = new TabPage { Name = "tabPage1", Text = "Columns" };
            this.tabPage2 = new TabPage { Name = "tabPage2", Text = "Document files" };
            this.allVisiableToolStripMenuItem = new ToolStripMenuItem("Set all visible") { Name = "allVisiableToolStripMenuItem" };
            this.setAllHiddenToolStripMenuItem = new ToolStripMenuItem("Set all hidden") { Name = "setAllHiddenToolStripMenuItem" };
            this._formatGridContextMenuStrip = new ContextMenuStrip(this.components) { Name = "_formatGridContextMenuStrip" };
            this._formatGridContextMenuStrip.Items.AddRange(new ToolStripItem[] { this.allVisiableToolStripMenuItem, this.setAllHiddenToolStripMenuItem });
            this._formatUltraGrid = new UltraGrid { Name = "_formatUltraGrid", Dock = DockStyle.Fill, ContextMenuStrip = this._formatGridContextMenuStrip };
            this.toolStripButton1 = new ToolStripButton("Set all visible") { Name = "toolStripButton1" };
            this.toolStripButton2 = new ToolStripButton("Set all hidden") { Name = "toolStripButton2" };
            this.toolStrip1 = new ToolStrip(this.toolStripButton1, this.toolStripButton2) { Name = "toolStrip1" };
            this.tabPage1.Controls.Add(this._formatUltraGrid);
            this.tabPage1.Controls.Add(this.toolStrip1);
            this.ultraCheckEditor1 = Add(this.tabPage2, new UltraCheckEditor(), "ultraCheckEditor1", "Documents are attached to this table", 10, 10, 300);
            this.ultraPanel2 = new UltraPanel { Name = "ultraPanel2", Left = 10, Top = 40, Width = 520, Height = 200 };
            this.tabPage2.Controls.Add(this.ultraPanel2);
            this.ultraLabel10 = Add(this.ultraPanel2, new UltraLabel(), "ultraLabel10", "Document type", 0, 5, 150);
            this.ultraComboEditor2 = Add(this.ultraPanel2, new UltraComboEditor(), "ultraComboEditor2", "", 160, 2, 300);
            this.ultraLabel11 = Add(this.ultraPanel2, new UltraLabel(), "ultraLabel11", "Place code column", 0, 35, 150);
            this.ultraComboEditor4 = Add(this.ultraPanel2, new UltraComboEditor(), "ultraComboEditor4", "", 160, 32, 300);
            this.ultraLabel12 = Add(this.ultraPanel2, new UltraLabel(), "ultraLabel12", "Place sub-code column", 0, 65, 150);
            this.ultraComboEditor1 = Add(this.ultraPanel2, new UltraComboEditor(), "ultraComboEditor1", "", 160, 62, 300);
            this.ultraLabel13 = Add(this.ultraPanel2, new UltraLabel(), "ultraLabel13", "Filter", 0, 95, 150);
            this.ultraTextEditor3 = Add(this.ultraPanel2, new UltraTextEditor(), "ultraTextEditor3", "", 160, 92, 300);
            this.ultraLabel14 = Add(this.ultraPanel2, new UltraLabel(), "ultraLabel14", "Monitor the folder", 0, 125, 150);
            this.ultraOptionSet3 = Add(this.ultraPanel2, new UltraOptionSet(), "ultraOptionSet3", "", 160, 120, 300);
            this.ultraOptionSet3.Items.Add(true, "Yes");
            this.ultraOptionSet3.Items.Add(false, "No");
            this.ultraLabel15 = Add(this.ultraPanel2, new UltraLabel(), "ultraLabel15", "Places where documents are kept and found for the rows of the table.", 0, 160, 500);
            this.tabControl1.TabPages.AddRange(new TabPage[] { this.tabPage1, this.tabPage2 });
            this.ultraPanel1.Controls.Add(this.tabControl1);
            this._formatUltraGrid.AfterRowUpdate += new RowEventHandler(this.FormatUltraGridAfterRowUpdate);
            this._formatUltraGrid.ClickCell += new ClickCellEventHandler(this.FormatUltraGridClickCell);
            this._formatGridContextMenuStrip.ItemClicked += new ToolStripItemClickedEventHandler(this.FormatUltraGridContextMenuStripItemClicked);
            this.toolStripButton1.Click += new System.EventHandler(this.ToolStripVisibleClick);
            this.toolStripButton2.Click += new System.EventHandler(this.ToolStripVisibleClick);
            this.ultraCheckEditor1.CheckedChanged += new System.EventHandler(this.FileAttachUltraCheckEditorCheckedChanged);

            // Enumerations section
            this._enumUltraPanel = Section("_enumUltraPanel");
            this.panel_enumeration = new Panel { Name = "panel_enumeration", Dock = DockStyle.Fill };
            this.groupBox_enumValues = new GroupBox { Name = "groupBox_enumValues", Text = "Values", Left = 10, Top = 10, Width = 420, Height = 420 };
            this._enumUltraListView = new UltraListView { Name = "_enumUltraListView", Left = 10, Top = 20, Width = 300, Height = 390 };
            this.groupBox_enumValues.Controls.Add(this._enumUltraListView);
            this._addEnumUltraButton = Add(this.groupBox_enumValues, new UltraButton(), "_addEnumUltraButton", "Add...", 320, 20, 90);
            this._editEnumUltraButton = Add(this.groupBox_enumValues, new UltraButton(), "_editEnumUltraButton", "Edit...", 320, 50, 90);
            this._deleteEnumUltraButton = Add(this.groupBox_enumValues, new UltraButton(), "_deleteEnumUltraButton", "Delete", 320, 80, 90);
            this.ultraButton2 = Add(this.groupBox_enumValues, new UltraButton(), "ultraButton2", "Up", 320, 120, 90);
            this.ultraButton1 = Add(this.groupBox_enumValues, new UltraButton(), "ultraButton1", "Down", 320, 150, 90);
            this.newButton = Add(this.groupBox_enumValues, new UltraButton(), "newButton", "New type...", 320, 190, 90);
            this._editEnumUltraButton.Enabled = this._deleteEnumUltraButton.Enabled = false;
            this.groupBox_enumMultiSelect = new GroupBox { Name = "groupBox_enumMultiSelect", Text = "Multiple selection", Left = 440, Top = 10, Width = 420, Height = 60 };
            this._separatorUltraCheckEditor = Add(this.groupBox_enumMultiSelect, new UltraCheckEditor(), "_separatorUltraCheckEditor", "Separator", 10, 22, 100);
            this._separatorUltraTextEditor = Add(this.groupBox_enumMultiSelect, new UltraTextEditor(), "_separatorUltraTextEditor", "", 120, 22, 60);
            this.groupBox_enumDynamic = new GroupBox { Name = "groupBox_enumDynamic", Text = "Dynamic values", Left = 440, Top = 80, Width = 420, Height = 170 };
            this.ultraCheckEditor_dynamic = Add(this.groupBox_enumDynamic, new UltraCheckEditor(), "ultraCheckEditor_dynamic", "Values from a reference table", 10, 20, 250);
            this.label1 = Add(this.groupBox_enumDynamic, new Label(), "label1", "Table", 10, 50, 100);
            this.ultraCombo_filterTable = Add(this.groupBox_enumDynamic, new UltraCombo(), "ultraCombo_filterTable", "", 120, 47, 280);
            this.label2 = Add(this.groupBox_enumDynamic, new Label(), "label2", "Display field", 10, 78, 100);
            this.ultraCombo_filterField = Add(this.groupBox_enumDynamic, new UltraCombo(), "ultraCombo_filterField", "", 120, 75, 280);
            this.label3 = Add(this.groupBox_enumDynamic, new Label(), "label3", "Value field", 10, 106, 100);
            this.ultraCombo_filterField2 = Add(this.groupBox_enumDynamic, new UltraCombo(), "ultraCombo_filterField2", "", 120, 103, 280);
            this.ultraLabel17 = Add(this.groupBox_enumDynamic, new UltraLabel(), "ultraLabel17", "Filter", 10, 134, 100);
            this.ultraTextEditor_selectFilter = Add(this.groupBox_enumDynamic, new UltraTextEditor(), "ultraTextEditor_selectFilter", "", 120, 131, 200);
            this.ultraButton_buildFilter = Add(this.groupBox_enumDynamic, new UltraButton(), "ultraButton_buildFilter", "Build...", 325, 130, 75);
            this.panel_enumeration.Controls.AddRange(new Control[] { this.groupBox_enumValues, this.groupBox_enumMultiSelect, this.groupBox_enumDynamic });
            this._enumUltraPanel.Controls.Add(this.panel_enumeration);
            this._enumUltraListView.ItemSelectionChanged += new ItemSelectionChangedEventHandler(this.EnumUltraListViewItemSelectionChanged);
            this._addEnumUltraButton.Click += new System.EventHandler(this.AddEnumUltraButtonultraButtonClick);
            this._editEnumUltraButton.Click += new System.EventHandler(this.EditEnumUltraButtonClick);
            this._deleteEnumUltraButton.Click += new System.EventHandler(this.DeleteEnumUltraButtonClick);
            this.ultraButton1.Click += new System.EventHandler(this.ultraButton1_Click);
            this.ultraButton2.Click += new System.EventHandler(this.ultraButton2_Click);
            this.newButton.Click += new System.EventHandler(this.newButton_Click);
            this._separatorUltraCheckEditor.CheckedChanged += new System.EventHandler(this._separatorUltraCheckEditor_CheckedChanged);
            this._separatorUltraTextEditor.ValueChanged += new System.EventHandler(this._separatorUltraTextEditor_ValueChanged);
            this.ultraCheckEditor_dynamic.CheckedChanged += new System.EventHandler(this.ultraCheckEditor_dynamic_CheckedChanged);
            this.ultraCombo_filterTable.TextChanged += new System.EventHandler(this.ultraCombo_filterTable_TextChanged);
            this.ultraCombo_filterField.TextChanged += new System.EventHandler(this.ultraCombo_filterField_TextChanged);
            this.ultraTextEditor_selectFilter.TextChanged += new System.EventHandler(this.ultraTextEditor_selectFilter_TextChanged);
            this.ultraButton_buildFilter.Click += new System.EventHandler(this.buildFilter_Click);

            // Captions section
            this._captionPanel = Section("_captionPanel");
            this.ultraGrid2 = new UltraGrid { Name = "ultraGrid2", Dock = DockStyle.Fill };
            this._captionPanel.Controls.Add(this.ultraGrid2);

            // EDP export section
            this._edpexportPanel = Section("_edpexportPanel");
            this.groupBox2 = new GroupBox { Name = "groupBox2", Text = "EDP export", Left = 10, Top = 10, Width = 420, Height = 100 };
            this.disableLocationsCheckBox = Add(this.groupBox2, new CheckBox(), "disableLocationsCheckBox", "Disable loading of locations", 10, 25, 300);
            this.edpOptionsButton = Add(this.groupBox2, new UltraButton(), "edpOptionsButton", "EDP options...", 10, 60, 120);
            this._edpexportPanel.Controls.Add(this.groupBox2);
            this.disableLocationsCheckBox.CheckedChanged += new System.EventHandler(this.disableLocationsCheckBox_CheckedChanged);
            this.edpOptionsButton.Click += new System.EventHandler(this.edpOptionsButton_Click);

            this.ConfigurationForm_Fill_Panel = new UltraPanel { Name = "ConfigurationForm_Fill_Panel", Dock = DockStyle.Fill };
            this.ConfigurationForm_Fill_Panel.Controls.AddRange(new Control[] { this._tabUltraPanel, this.ultraPanel1, this._enumUltraPanel, this._captionPanel, this._edpexportPanel });

            this.ClientSize = new Size(1100, 700);
            this.Controls.Add(this.ConfigurationForm_Fill_Panel);
            this.Controls.Add(this._categoryUltraTree);
            this.Controls.Add(this.panel_options);
            this.Name = "ConfigurationForm";
            this.Text = "EDGE Configuration";
            this.StartPosition = FormStartPosition.CenterParent;
            this.ResumeLayout(false);
        }

        private static UltraPanel Section(string name)
        {
            return new UltraPanel { Name = name, Dock = DockStyle.Fill, Enabled = false };
        }

        private static T Add<T>(Control parent, T control, string name, string text, int x, int y, int width) where T : Control
        {
            control.Name = name;
            control.Text = text;
            control.SetBounds(x, y, width, control.Height);
            parent.Controls.Add(control);
            return control;
        }
    }
}
