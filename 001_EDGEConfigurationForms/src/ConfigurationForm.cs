namespace EDGE_Configuration.Forms
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using System.IO;
    using System.Text;
    using System.Text.RegularExpressions;
    using System.Windows.Forms;
    using System.Xml;
    using System.Xml.Schema;
    using SyreRa.EDGE;
    using SyreRa.EDGE.Forms;
    using SyreRa.EDP;
    using Infragistics.Win;
    using Infragistics.Win.Misc;
    using Infragistics.Win.UltraWinEditors;
    using Infragistics.Win.UltraWinGrid;
    using Infragistics.Win.UltraWinTree;

    /// <summary>
    /// The main form for the configuration tool
    /// </summary>
    public partial class ConfigurationForm : Form, IPluginForm, IEdgeConfigTool
    {
        #region Fields
        #region Private
        /// <summary>
        /// The table currently being configured
        /// </summary>
        private string _currentTable;

        /// <summary>
        /// The table last accessed in the grid
        /// </summary>
        private string _lastAccessedTable;

        /// <summary>
        /// The format loaded for config
        /// </summary>
        private Format _edgeFormat;

        /// <summary>
        /// The edd loaded for config
        /// </summary>
        private EddFormatDefinition _eddFormat;

        /// <summary>
        /// List to contain names of columns of the current selected table from the edd for second filter
        /// </summary>
        private List<string> _columnsList = new List<string>();

        /// <summary>
        /// The current length of the largest enum length that has been loaded
        /// </summary>
        private int _currentEnumMaxLength;

        /// <summary>
        /// Flag to signal that an enumeration setting has been changed.
        /// </summary>
        private bool _enumChanged;

        /// <summary>
        /// The xml schema of the enumerations
        /// </summary>
        private XmlSchema _enumSchema = new XmlSchema();

        /// <summary>
        /// The xml path of the schema file
        /// </summary>
        private string _enumXmlPath = string.Empty;

        /// <summary>
        /// Flag to signal that a change has been made to the configuration.
        /// </summary>
        private bool _saveRequired;

        /// <summary>
        /// Signals that the data has been saved at least once, will save settings when closing
        /// </summary>
        private bool _hasEverSaved;

        /// <summary>
        /// Flag to signal that a change has been made to the format during a import / export.
        /// </summary>
        private bool _formatReloadRequired;

        /// <summary>
        /// determines if the liveData feature is enabled
        /// </summary>
        private bool liveDatadefaultChecked = true;

        /// <summary>
        /// determines if the upperCaseKeyValue feature is enabled
        /// </summary>
        private bool upperCaseKeyValueDefaultChecked = true;

        /// <summary>
        /// tells system not to fail a load from another thread 
        /// </summary>
        private bool _failLoad;

        /// <summary>
        /// determines if the current config was loaded in by migration
        /// </summary>
        private bool isMigrate;

        /// <summary>
        /// Prevents firing all of the change events in code
        /// </summary>
        private bool ignoreChangeEvents = false;

        /// <summary>
        /// This is the list of errors that would cause a tab not to display!  These are given to the user for review
        /// in hopes that they correct them before exiting
        /// </summary>
        private List<ErrorLink> listErrorTabs = new List<ErrorLink>();

        /// <summary>
        /// The value of the enums saved, used to describe the message change to the user.
        /// </summary>
        private string enumString;

        /// <summary>
        /// The value of the configs saved, used to describe the message change to the user.
        /// </summary>
        private string configString;

        /// <summary>
        /// The custom caption list, available on the current EdgeConfigurator
        /// To detect when we will be overwritting a customer's custom caption
        /// </summary>
        private List<string> customCaptions = new List<string>();

        /// <summary>
        /// The list of old enumerations
        /// </summary>
        private List<EdgeEnum> oldEnumerationList = new List<EdgeEnum>();    

        /// <summary>
        /// The list of current enumerations
        /// </summary>
        private List<EdgeEnum> currentEnumerationList = new List<EdgeEnum>();
        
        /// <summary>
        /// Schema keys for statistics
        /// </summary>
        private List<string> schemaNames = new List<string>();

        /// <summary>
        /// Schema values for statistics
        /// </summary>
        private List<string> schemaValues = new List<string>();

        /// <summary>
        /// A list of entries that contain a lookup value to the table name
        /// </summary>
        private Dictionary<UltraGridRow, DefaultFormatSettings> _formatLookup = new Dictionary<UltraGridRow, DefaultFormatSettings>();
    
        /// <summary>
        /// Document for Xml of dynamic enums
        /// </summary>
        private XmlDocument doc = new XmlDocument();
        #endregion
        #region Controls
        private IContainer components;
        private Infragistics.Win.UltraWinCalcManager.UltraCalcManager ultraCalcManager1;
        private UltraGrid _formatUltraGrid;
        private UltraPanel _tabUltraPanel;
        private UltraTree _categoryUltraTree;
        private UltraPanel _enumUltraPanel;
        private Infragistics.Win.UltraWinListView.UltraListView _enumUltraListView;
        private UltraButton _addEnumUltraButton;
        private UltraButton _editEnumUltraButton;
        private UltraButton _deleteEnumUltraButton;
        private UltraButton _saveUltraButton;
        private UltraButton _closeUltraButton;
        private UltraPanel ConfigurationForm_Fill_Panel;
        private UltraPanel ultraPanel1;
        private ToolStrip toolStrip1;
        private ToolStripButton toolStripButton1;
        private ToolStripButton toolStripButton2;
        private ToolStripMenuItem allVisiableToolStripMenuItem;
        private ToolStripMenuItem setAllHiddenToolStripMenuItem;
        private ContextMenuStrip _formatGridContextMenuStrip;
        private UltraGrid ultraGrid1;
        private TabControl tabControl1;
        private TabPage tabPage1;
        private TabPage tabPage2;
        private UltraLabel ultraLabel10;
        private UltraCheckEditor ultraCheckEditor1;
        private UltraLabel ultraLabel11;
        private UltraComboEditor ultraComboEditor2;
        private UltraLabel ultraLabel12;
        private UltraTextEditor ultraTextEditor3;
        private UltraLabel ultraLabel15;
        private UltraLabel ultraLabel14;
        private UltraComboEditor ultraComboEditor1;
        private UltraComboEditor ultraComboEditor4;
        private UltraLabel ultraLabel13;
        private UltraPanel ultraPanel2;
        private UltraButton ultraButton2;
        private UltraButton ultraButton1;
        private UltraOptionSet ultraOptionSet3;
        private UltraLabel ultraLabel17;
        private UltraTextEditor _separatorUltraTextEditor;
        private UltraCheckEditor _separatorUltraCheckEditor;
        private UltraButton importButton;
        private UltraButton configReplace;
        private UltraPanel _captionPanel;
        private UltraGrid ultraGrid2;
        private UltraButton migrateAll;
        private UltraButton newButton;
        private UltraPanel _edpexportPanel;
        private System.Windows.Forms.CheckBox disableLocationsCheckBox;
        private System.Windows.Forms.CheckBox liveDataCheckBox;
        private GroupBox groupBox_enumValues;
        private GroupBox groupBox2;
        private FontDialog fontDialog1;
        private UltraButton edpOptionsButton;
        private System.Windows.Forms.CheckBox upperCaseKeyValuesCheckBox;
        private UltraButton hideButton;
        private UltraButton showButton;
        private GroupBox groupBox3;
        private UltraButton ultraButton_ignoreError;
        private System.Windows.Forms.Panel panel_enumeration;
        private GroupBox groupBox_enumMultiSelect;
        private GroupBox groupBox_enumDynamic;
        private System.Windows.Forms.Label label1;
        private UltraCheckEditor ultraCheckEditor_dynamic;
        private UltraTextEditor ultraTextEditor_selectFilter;
        private UltraCombo ultraCombo_filterTable;
        private System.Windows.Forms.Label label2;
        private UltraCombo ultraCombo_filterField;
        private UltraButton ultraButton_buildFilter;
        private System.Windows.Forms.Label label3;
        private UltraCombo ultraCombo_filterField2;
        private System.Windows.Forms.Panel panel_options;
        #endregion
        #region Static
        /// <summary>
        /// string used for identifying the read_only lookup column in the format grid.
        /// </summary>
        public const string READ_ONLY_LOOKUP = "lookup(read-only)";

        /// <summary>
        /// string used for identifying the default value for lookup column in the format grid.
        /// </summary>
        public const string READ_ONLY_DEFAULT = "default(read-only)";

        /// <summary>
        /// string used for identifying the foreign column in the format grid.
        /// </summary>
        public const string FOREIGN_FILTER = "foreign filter column";

        /// <summary>
        /// string used for identifying the related column in the format grid.
        /// </summary>
        public const string RELATED_FILTER = "related filter column";

        /// <summary>
        /// string used for identifying the filter_column_2 column in the format grid.
        /// </summary>
        public const string FILTER_COLUMN_2 = "filter_column_2";

        /// <summary>
        /// string used for identifying the filter_value_2 column in the format grid.
        /// </summary>
        public const string FILTER_VALUE_2 = "filter_value_2";

        /// <summary>
        /// string used for identifying the dynamic java enumerations of documents.
        /// </summary>
        public const string DOC_TYPE_ENUM = "doc_type";
        #endregion
        #endregion

        #region Constructor
        public ConfigurationForm()
        {
            InitializeComponent();
        }
        #endregion

        #region Methods
        #region Private
        /// <summary>
        /// The 6.4 changed tabs, they have a different key name.
        /// </summary>
        /// <returns></returns>
        private Dictionary<string, string> listChangedTabNames6_4()
        {
            // Maps the old tab caption to the key name the tab has now.
            return new Dictionary<string, string>()
            {
                {"Field Samples","TabFieldSamples"},
                {"Well Installation","TabWellConstruction"},
                {"Activities","TabInspection"},
                {"Water Levels","TabActivitySPM_WaterLevel"},
                {"Purge Rates","TabActivitySPM_Purge"}
            };
        }

        #region Displaying Forms
        /// <summary>
        /// Puts all of the left and right forms in an initial state.
        /// </summary>
        private void DisplayForm()
        {
            // Change handlers check this flag, so the setup below can fill the grid, tree and
            // value lists without marking the configuration as changed.
            ignoreChangeEvents = true;
            // Makes the loaded configuration the baseline, so a later RejectChanges when closing
            // without saving goes back to this state.
            _edgeFormat.Config.AcceptChanges();
            // Enum nodes must be in the tree before the lookup value list is built further down,
            // because that list copies the text of each enum node.
            this.LoadEnumNames();
            _enumUltraListView.ViewSettingsDetails.ImageSize = Size.Empty;

            // add all the table names to the tree view.
            foreach (EddTable table in _eddFormat.Tables)
            {
                // Only tables whose group contains "field" (in any case) get a format node.
                if (table.Group.ToLower().Contains("field"))
                {
                    // The node key gets a "Format_" prefix and the node text is the bare table
                    // name; selecting the node passes the text, not the key, on to
                    // DisplayFormatSection.
                    _categoryUltraTree.Nodes["FormatSections"].Nodes.Add("Format_" + table.TableName, table.TableName);
                }
            }

            EddPackage package = _edgeFormat.Rvf;

            //load all of the lookups that would be available.
            _formatUltraGrid.DisplayLayout.ValueLists.Add("lookup");
            // "_blank" and "(default)" are added ahead of the table and enum names, but the
            // ascending sort set below decides the order the user sees.
            _formatUltraGrid.DisplayLayout.ValueLists["lookup"].ValueListItems.Add("_blank");
            _formatUltraGrid.DisplayLayout.ValueLists["lookup"].ValueListItems.Add("(default)");
            foreach (DataTable table in package.Tables)
            {
                _formatUltraGrid.DisplayLayout.ValueLists["lookup"].ValueListItems.Add(table.TableName, table.TableName);
            }
            foreach (UltraTreeNode node in _categoryUltraTree.Nodes["Enum"].Nodes)
            {
                // A name found both in the tree and in a package or edd table is added once for
                // each source.
                _formatUltraGrid.DisplayLayout.ValueLists["lookup"].ValueListItems.Add(node.Text, node.Text);
            }
            foreach (DataTable table in _edgeFormat.Edd.Tables)
            {
                _formatUltraGrid.DisplayLayout.ValueLists["lookup"].ValueListItems.Add(table.TableName, table.TableName);
            }
            // The sort applies to display only; items keep the data values they were added with.
            _formatUltraGrid.DisplayLayout.ValueLists["lookup"].SortStyle = ValueListSortStyle.Ascending;
            //now load for foreign filter
            _formatUltraGrid.DisplayLayout.ValueLists.Add("lookupcolumn");
            // These lists start empty; the foreign list is filled per table by
            // SetupForeignFilters.
            _formatUltraGrid.DisplayLayout.ValueLists.Add("foreign");
            _formatUltraGrid.DisplayLayout.ValueLists.Add("related");
            _formatUltraGrid.DisplayLayout.ValueLists.Add(FILTER_COLUMN_2);
            _formatUltraGrid.DisplayLayout.ValueLists.Add(FILTER_VALUE_2);
            _formatUltraGrid.DisplayLayout.ValueLists.Add("filter_operator");
            // The empty item lets a row have no operator when there is no second filter.
            _formatUltraGrid.DisplayLayout.ValueLists["filter_operator"].ValueListItems.Add(string.Empty);
            _formatUltraGrid.DisplayLayout.ValueLists["filter_operator"].ValueListItems.Add("AND");
            _formatUltraGrid.DisplayLayout.ValueLists["filter_operator"].ValueListItems.Add("OR");

            // Sorting is turned off after the nodes are added, so the tree keeps the order in
            // which they were added.
            _categoryUltraTree.Override.Sort = SortType.None;

            // Change handlers are live again from here on.
            ignoreChangeEvents = false;
        }
        #endregion

        #region Forms Actions
        /// <summary>
        /// allows user to build strings that do not actually exist in the database.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ultraCheckEditor_dynamic_CheckedChanged(object sender, EventArgs e)
        {
            bool isChecked = ((UltraCheckEditor)sender).Checked;
            if (!isChecked)
            {
                // Keeps the caller's flag and restores it afterwards, instead of forcing it to
                // false, so an outer suppression stays in force after this handler.
                bool ignoreEvents = this.ignoreChangeEvents;
                this.ignoreChangeEvents = true;
                // Clearing these four texts would fire their change handlers, so it runs with
                // events suppressed.
                ultraCombo_filterField.Text = "";
                ultraCombo_filterField2.Text = "";
                ultraCombo_filterTable.Text = "";
                ultraTextEditor_selectFilter.Text = "";
                this.ignoreChangeEvents = ignoreEvents;
                // Runs after the flag is restored, so the cleared filter is applied with the
                // caller's event setting.
                this.UpdateDynamicEnumValues();
                // The field combos and the build button are only turned off here; turning them
                // back on is left to the table selection, not to checking the box.
                ultraCombo_filterField.Enabled = false;
                ultraCombo_filterField2.Enabled = false;
                ultraButton_buildFilter.Enabled = false;
            }
            // The table combo follows the check box in both directions.
            ultraCombo_filterTable.Enabled = isChecked;
        }

        /// <summary>
        /// Fills the foreign filter value list with the columns of the current table.
        /// </summary>
        private void SetupForeignFilters()
        {

            // Does nothing when no table is selected; a selected table is expected to exist in the
            // edd, or the indexer fails.
            if (_currentTable != null)
            {
                // Setup foreign filters
                _formatUltraGrid.DisplayLayout.ValueLists["foreign"].ValueListItems.Clear();
                // The empty item lets the user clear a foreign filter.
                _formatUltraGrid.DisplayLayout.ValueLists["foreign"].ValueListItems.Add(string.Empty);
                foreach (DataColumn column in _edgeFormat.Edd.Tables[_currentTable].Columns)
                {
                    _formatUltraGrid.DisplayLayout.ValueLists["foreign"].ValueListItems.Add(column.ColumnName);
                }
                _formatUltraGrid.DisplayLayout.ValueLists["foreign"].SortStyle = ValueListSortStyle.Ascending;
            }
        }

        private void SetupRelatedFilters()
        {
        }
        #endregion
        #region Tabs

        /// <summary>
        /// Saves all of the format modifications made.
        /// </summary>
        /// <remarks>This is the function that must be called to save the settings before closing.</remarks>
        private void SaveConfig()
        {
            string errorMessage = string.Empty;
            bool showError = false;

            // Any tab with unresolved lookup rows blocks the whole save, so no section is written
            // until the user fixes them.
            if (listErrorTabs.Count > 0)
            {
                foreach (ErrorLink link in listErrorTabs)
                {
                    // Tabs with no rows left in their error list are skipped and do not block the
                    // save.
                    if (link.rowNames.Count > 0)
                    {
                        showError = true;
                        foreach (string row in link.rowNames)
                        {
                            // One bullet line for each bad row, for example "• Field Samples -
                            // sample_date".
                            errorMessage = errorMessage + "• " + link.tabName + " - " + row + "\n";
                        }
                    }
                }
                if (showError)
                {
                    MessageBox.Show(My.Resources.msg_InvalidLookup + errorMessage, My.Resources.Title_Warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    // Returns with _saveRequired left unchanged, so the close prompt still sees
                    // unsaved work.
                    return;
                }
            }
            // Formats, tabs and captions are saved in this order, and all of it happens before the
            // schema file is written.
            this.SaveFormatSection();
            this.SaveTabSection();
            this.SaveCaptionSection();

            // The enum schema file is only rewritten when an enumeration was changed.
            if (_enumChanged)
            {
                // Save schema
                FileStream oStream = new FileStream(_enumXmlPath, FileMode.Create, FileAccess.ReadWrite);
                XmlTextWriter oSchemaWriter = new XmlTextWriter(oStream, new UTF8Encoding());
                oSchemaWriter.Formatting = Formatting.Indented;

                _enumSchema.Write(oSchemaWriter);

                // The writer is closed before the stream so its buffered output reaches the file.
                oSchemaWriter.Close();
                oStream.Close();

                _enumChanged = false;
            }
            // Cleared only after every section has been saved.
            _saveRequired = false;
            // Saving at least once is what later causes the settings to be saved on close.
            _hasEverSaved = true;
        }

        /// <summary>
        /// On Save Button event.
        /// <para> Calls the save function.</para>
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SaveUltraButtonClick(object sender, EventArgs e)
        {
            this.SaveConfig();
        }

        /// <summary>
        /// The backdrop of the configuration tool, a collection of sections
        /// each containing a piece of the schema xml that the user can configure.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void CategoryUltraTreeAfterSelect(object sender, SelectEventArgs e)
        {
            // Hide other sections
            if (_tabUltraPanel.Enabled)
            {
                this.CloseTabSection();
            }
            else if (_formatUltraGrid.Enabled)
            {
                this.CloseFormatSection();
            }
            else if (_enumUltraPanel.Enabled)
            {
                this.CloseEnumSection();
            }
            else if (_captionPanel.Enabled)
            {
                this.CloseCaptionSection();
            }
            else if (_edpexportPanel.Enabled)
            {
                this.CloseEdpExportSection();
            }

            // A selection of zero or several nodes leaves every section closed.
            if (e.NewSelections.Count == 1)
            {
                if (e.NewSelections[0].Key.Equals("Tabs"))
                {
                    // The tab section reads its data from Main and the configuration; the node tag
                    // it receives is not used to build the grid.
                    DisplayTabSection(e.NewSelections[0].Tag as SyreRa.EDGE.Forms.ITabForm);
                }
                else if (e.NewSelections[0].Key.Equals("Captions"))
                {
                    DisplayCaptionSection();
                }
                else if (e.NewSelections[0].Key.Equals("EdpExport"))
                {
                    DisplayEdpExportSection();
                }
                else if (e.NewSelections[0].Parent != null)
                {
                    if (e.NewSelections[0].Parent.Key.Equals("FormatSections"))
                    {
                        DisplayFormatSection(e.NewSelections[0].Text);
                    }
                    else if (e.NewSelections[0].Parent.Key.Equals("Enum"))
                    {
                        DisplayEnumSection(e.NewSelections[0].Tag as XmlSchemaSimpleType);
                    }
                }
                else if (e.NewSelections[0].Parent == null)
                {
                    if (e.NewSelections[0].Key.Equals("FormatSections"))
                    {
                        DisplayFormatSection(null);
                    }
                    else if (e.NewSelections[0].Key.Equals("Enum"))
                    {
                        DisplayEnumSection(null);
                    }
                }
            }
            return;
        }

        /// <summary>
        /// Close the configuration form
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void CloseUltraButtonClick(object sender, EventArgs e)
        {
            // The prompt only appears when a handler has set _saveRequired.
            if (_saveRequired)
            {
                DialogResult response = MessageBox.Show(My.Resources.msg_SaveChanges, My.Resources.Title_Save, MessageBoxButtons.YesNoCancel);
                if (response == DialogResult.Yes)
                {
                    this.SaveConfig();
                    if (_saveRequired)
                    {
                        return;
                    }
                }
                else if (response == DialogResult.Cancel)
                {
                    return;
                }
                else
                {
                    // "No" rolls the configuration back to the state accepted at load or at the
                    // last save.
                    _edgeFormat.Config.RejectChanges();
                }
            }

            // Setting DialogResult closes the form when it is shown as a dialog.
            this.DialogResult = DialogResult.OK;
        }
        #endregion
        #region Formats 

        /// <summary>
        /// Reopens the format with and without a backup depending on the function calls return values.
        /// </summary>
        private void ReopenFormat()
        {
            Format.RefreshCurrentUser();
            Cursor = Cursors.AppStarting;
            // The reopen replaces the loaded format, so the current instance is fetched again
            // below instead of keeping the old reference.
            Main.GetInstance().ReopenFormat(true, false);
            Cursor = Cursors.Arrow;
            _edgeFormat = Main.GetInstance().GetFormat();
        }
        #endregion
        #region Tabs Editor

        /// <summary>
        /// On clicking the table tab configuration.
        /// <para>Function sets up the tab config section by enabling and bringing the tab to the front.</para>
        /// </summary>
        /// <param name="tab"></param>
        private void DisplayTabSection(ITabForm tabForm)
        {
            _tabUltraPanel.BringToFront();
            _tabUltraPanel.Enabled = true;
            // The show/hide buttons and their group are only made visible here; closing the
            // section only disables the panel.
            showButton.Visible = true;
            hideButton.Visible = true;
            groupBox3.Visible = true;

            // The table is built once; later visits reuse the grid and any edits not yet saved.
            if (ultraGrid1.DataSource == null)
            {
                DataTable data = new DataTable("Tabs");
                data.Columns.Add(new DataColumn("Name", typeof(string)));
                data.Columns.Add(new DataColumn("Tab Caption", typeof(string)));
                data.Columns.Add(new DataColumn("Form Title", typeof(string)));
                data.Columns.Add(new DataColumn("Available", typeof(bool)));
                data.Columns.Add(new DataColumn("Type", typeof(string)));
                data.Columns.Add(new DataColumn("Location Type", typeof(string)));

                // Without an rt_location_type table there are no location codes to choose from, so
                // the column can't be edited.
                if (!_edgeFormat.Rvf.Tables.Contains("rt_location_type"))
                {
                    data.Columns["Location Type"].ReadOnly = true;
                }

                // name : tab
                Dictionary<string, DataRow> tabNames = new Dictionary<string, DataRow>();
                foreach (string key in Main.GetInstance().GetTabNames())
                {
                    // Column order matters: SaveTabSection reads the values by index 0, 1, 2, 3
                    // and 5, and leaves out Type at index 4.
                    DataRow row = data.Rows.Add(
                        key,
                        _edgeFormat.Config.GetTabCaption(key),
                        _edgeFormat.Config.GetFormTitleCaption(key),
                        _edgeFormat.Config.GetTabAvaliablility(key),
                        TabTypes.Custom.ToString(),
                        _edgeFormat.Config.GetTabHoleTypes(key));
                    // Adding the same tab name twice would throw here.
                    tabNames.Add(key, row);
                }

                data.Columns["Name"].ReadOnly = true;
                data.Columns["Type"].ReadOnly = true;
                // Accepting the loaded rows means GetChanges later returns only the user's edits.
                data.AcceptChanges();

                // link it to a grid
                ultraGrid1.DataSource = data;

                if (ultraGrid1.DisplayLayout != null && ultraGrid1.DisplayLayout.Bands != null && ultraGrid1.DisplayLayout.Bands.Count > 0)
                {
                    foreach (UltraGridColumn column in ultraGrid1.DisplayLayout.Bands[0].Columns)
                    {
                        // Every column starts 200 pixels wide.
                        column.Width = 200;
                    }
                }
                if (_edgeFormat.Rvf.Tables.Contains("rt_location_type"))
                {
                    UltraCombo combo = new UltraCombo();


                    DataTable dataLocType = new DataTable();
                    dataLocType.Columns.Add("location_type", typeof(string));

                    foreach (DataRow row in _edgeFormat.Rvf.Tables["rt_location_type"].Rows)
                    {
                        dataLocType.Rows.Add(
                            row["location_type_code"].ToString()
                            );
                    }

                    dataLocType.AcceptChanges();
                    combo.DataSource = dataLocType;

                    // An unbound bool column holds the check state for each code; VisiblePosition
                    // 0 puts the check box first.
                    UltraGridColumn comboChk = combo.DisplayLayout.Bands[0].Columns.Add();
                    comboChk.Key = "Selected";
                    comboChk.Header.Caption = string.Empty;
                    comboChk.Header.CheckBoxVisibility = HeaderCheckBoxVisibility.Always;
                    comboChk.DataType = typeof(bool);
                    comboChk.Header.VisiblePosition = 0;

                    combo.CheckedListSettings.CheckStateMember = "Selected";
                    combo.CheckedListSettings.EditorValueSource = EditorWithComboValueSource.CheckedItems;
                    // Checked codes become one comma-separated value, for example "MW,SB", which
                    // is what is saved as the tab's location types.
                    combo.CheckedListSettings.ListSeparator = ",";
                    combo.CheckedListSettings.EditorValueSource = EditorWithComboValueSource.CheckedItems;

                    // The combo becomes the cell editor for the Location Type column of every tab
                    // row.
                    ultraGrid1.DisplayLayout.Bands[0].Columns["Location Type"].EditorComponent = combo;

                    ultraGrid1.DisplayLayout.Bands[0].Columns["Type"].Hidden = true;
                }
                else
                {
                    ultraGrid1.DisplayLayout.Bands[0].Columns["Location Type"].Hidden = true;
                }
            }
        }

        /// <summary>
        /// On closing the tab configuration
        /// <para>Function sets the tab config section invisible.</para>
        /// </summary>
        private void CloseTabSection()
        {
            _tabUltraPanel.Enabled = false;
        }

        /// <summary>
        /// Updates the backing data and saves the tab configurations.
        /// </summary>
        private void SaveTabSection()
        {
            // Nothing is written when no row has changed since the last accept.
            if (ultraGrid1.DataSource is DataTable && (ultraGrid1.DataSource as DataTable).GetChanges() != null)
            {
                foreach (DataRow row in (ultraGrid1.DataSource as DataTable).GetChanges().Rows)
                {
                    // Name is passed as the key, and Available must hold a bool for the cast to
                    // succeed.
                    _edgeFormat.Config.UpdateTabConfig(row[0] as string, row[1] as string, row[2] as string, (bool)row[3], row[5] as string);
                }
                (ultraGrid1.DataSource as DataTable).AcceptChanges();
                _edgeFormat.Config.AcceptChanges();
                // Tab settings are written as soon as the tab section is saved, separately from
                // the other sections.
                _edgeFormat.Config.Save();
            }
        }

        private void ultraGrid1_AfterRowUpdate(object sender, RowEventArgs e)
        {
            _saveRequired = true;
        }

        private void ultraGrid1_BeforeCellActivate(object sender, CancelableCellEventArgs e)
        {
            // Positions 0 and 4 are Name and Type in the order the columns were created; moving
            // columns changes which cells are blocked.
            if (e.Cell.Column.Header.VisiblePosition == 0 || e.Cell.Column.Header.VisiblePosition == 4)
            {
                e.Cancel = true;
                return;
            }
        }

        private void ultraGrid1_InitializeLayout(object sender, InitializeLayoutEventArgs e)
        {
            ultraGrid1.DisplayLayout.Bands[0].SortedColumns.Clear();
            // Rows are sorted by Name in ascending order whenever the layout is set up.
            ultraGrid1.DisplayLayout.Bands[0].SortedColumns.Add(ultraGrid1.DisplayLayout.Bands[0].Columns[0], false);
        }

        private void showButton_Click(object sender, EventArgs e)
        {
            DataTable table = ultraGrid1.DataSource as DataTable;
            if (table != null)
            {
                // Select() returns an array copy, so the rows can be changed while looping; each
                // change counts as an edit for SaveTabSection.
                foreach (DataRow row in table.Select())
                {
                    row["Available"] = true;
                }
                // Set even when the table has no rows.
                _saveRequired = true;
            }
        }

        private void hideButton_Click(object sender, EventArgs e)
        {
            DataTable table = ultraGrid1.DataSource as DataTable;
            if (table != null)
            {
                foreach (DataRow row in table.Select())
                {
                    row["Available"] = false;
                }
                _saveRequired = true;
            }
        }
        #endregion
        #region Enumeration Editor

        /// <summary>
        /// Shows the dialog for the ignored errors.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ultraButton_ignoreError_Click(object sender, EventArgs e)
        {
            IgnoreErrorsDialog.Execute();
        }
        #endregion
        #region _formatUltraGrid Editor
        /// <summary>
        /// Marks the configuration as changed when a cell is edited.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ultraGrid1_CellChange(object sender, CellEventArgs e)
        {
            _saveRequired = true;
        }
        #endregion
        #endregion
        #endregion

    }
}
