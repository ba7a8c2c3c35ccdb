/*
 * Shows a depth grid, a stack of user-defined data sections and a signature panel for one selected
 * location, and lets the user add, edit or delete those sections from the toolbar. Section layouts
 * live in per-user options whose keys are built by GetFullValueName from the form type, the open
 * EDD's name and a value name. The host's events drive the work: the first format-opened event
 * while the form is visible builds everything, and tab or location events then refresh it through
 * UpdateForLocation. Toolbar edits show a dialog, write the options, then rebuild the affected
 * sections and refresh for the remembered location.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using SyreRa.EDGE;
using SyreRa.EDGE.Extra;
using SyreRa.EDGE.Extra.Controls;
using SyreRa.EDGE.Forms;
using EDGE.CustomForms.Controls;
using EDGE.CustomForms.Helpers;
using EDGE.CustomForms.Properties;
using Infragistics.Win.Misc;
using Infragistics.Win.Printing;
using Infragistics.Win.UltraWinToolbars;
using CurrentUser = SyreRa.Common.CurrentUser;

namespace EDGE.CustomForms.Forms
{
    public partial class DepthForm : Form, ITabForm
    {
        /// <summary>
        /// Depth column definitions parsed from the options; SetupDepthSections replaces the whole
        /// list, and every grid refresh passes it in.
        /// </summary>
        List<DepthGridControl.FormatSection> _formatSections = new List<DepthGridControl.FormatSection>();
        /// <summary>
        /// Live data section controls keyed by descriptor, so a rebuild updates and reorders
        /// existing controls instead of creating new ones; entries leave only through the delete
        /// path in CreateEditDataSection.
        /// </summary>
        Dictionary<string, DataSection> _dataSections = new Dictionary<string, DataSection>();

        /// <summary>
        /// These values hold a '|'-separated list of descriptors; each descriptor's own definition
        /// is stored under the same name plus "_" plus the descriptor.
        /// </summary>
        const string DATA_SECTION = "DATA_SECTION";
        const string DEPTH_SECTION = "DEPTH_SECTION";

        /// <summary>
        /// The location currently shown, or null when none or several are selected; after a section
        /// edit the form refreshes for this row again.
        /// </summary>
        DataRow _locationRow;
        Format _edgeFormat;

        /// <summary>
        /// Setup runs once; if the form is hidden when the format opens, it waits for a later
        /// format-opened event while visible.
        /// </summary>
        bool _firstLoad = true;
        /// <summary>
        /// Location-selected events are ignored unless this tab is the active one.
        /// </summary>
        bool tabSelected;

        public DepthForm()
        {
            InitializeComponent();
        }

        public void Handler_AfterEddClosed(Object sender, EventArgsEdd e)
        {
        }

        public void Handler_AfterEddOpen(Object sender, EventArgsEdd e)
        {
            // The location handlers check Enabled, so updates only flow after an EDD has opened.
            Enabled = true;
        }

        public void Handler_AfterFormatOpened(Object sender, EventArgsFormat e)
        {
            // Stored before SetupForm runs because GetFullValueName reads the EDD name from this
            // field.
            _edgeFormat = e.Format;

            if (_firstLoad && Visible)
            {
                SetupForm(e.Format);
                _firstLoad = false;
            }

            if (e.Format.Config != null)
            {
                _titleLabel.Text = e.Format.Config.GetTabCaption(Name); ;
            }
        }

        public void Handler_AfterLocationFilterChanged(Object sender, EventArgsLocationFilter e)
        {
        }

        public void Handler_AfterLocationSelected(Object sender, IApplicationComponentLocationChooser locationChooser)
        {
            if (tabSelected && Enabled)
            {
                UpdateForLocations(locationChooser.GetSelectedLocations());
            }
        }

        public void Handler_AfterTabSelected(Object sender, ITabForm selectedTab)
        {
            // On becoming active the tab catches up with whatever locations were chosen while it
            // was hidden.
            if (selectedTab.Equals(this))
            {
                tabSelected = true;

                if (Main.GetInstance().GetLocationChooser().GetSelectedLocations() != null && Enabled)
                {
                    UpdateForLocations(Main.GetInstance().GetLocationChooser().GetSelectedLocations());
                }
            }
            else
            {
                if (tabSelected)
                {
                    tabSelected = false;
                }
            }
        }

        public void Handler_AfterTaskFilterChanged(Object sender, EventArgsTaskFilter e)
        {
        }

        public void Handler_BeforeEddOpen(Object sender, EventArgsEdd e)
        {
            // Clearing the location before an EDD opens empties the sections and grid and disables
            // the signature control.
            _locationRow = null;
            UpdateForLocation(_locationRow);
        }

        public void Handler_BeforeEddSave(Object sender, EventArgsEdd e)
        {
        }

        public void Print()
        {
            // Buttons are hidden only for the preview; ShowDialog blocks, so they come back after
            // the dialog closes, while PageBreakOnControl stays true afterwards.
            _depthGridControl.HideButtons(true);
            ucSignature1.HideButtons(true);
            _edgePrintDocument.PageBreakOnControl = true;
            _ultraPrintPreviewDialog.ShowDialog();
            _depthGridControl.HideButtons(false);
            ucSignature1.HideButtons(false);
        }

        public new Form Form
        {
            get { return this; }
        }

        public ToolTip GetToolTip()
        {
            return new ToolTip();
        }

        /// <summary>
        /// Renders the whole panel for the given location and returns it as a single image tagged
        /// with the location code plus ".jpg"; the form stays on that location afterwards. A null
        /// or non-string code gives an empty list.
        /// </summary>
        public List<Image> GetImagesToPrint(DataRow locationRow)
        {
            List<Image> images = new List<Image>();

            if (!locationRow.IsNull("sys_loc_code"))
            {
                string locCode = locationRow["sys_loc_code"] as string;
                if (locCode != null)
                {
                    // UpdateForLocation reads "SYS_LOC_CODE"; DataRow column lookup ignores case
                    // when only one column matches, so both spellings reach the same column.
                    UpdateForLocation(locationRow);
                    _depthGridControl.HideButtons(true);
                    ucSignature1.HideButtons(true);
                    images.Add(EDGEPrintDocument.ReturnImage(flowLayoutPanel1));
                    _depthGridControl.HideButtons(false);
                    ucSignature1.HideButtons(false);
                    images[0].Tag = locCode +".jpg" ;
                }
            }
            return images;
        }

        public void EvaluateErrorCounter(List<DataRow> tabRows, ref int countErrors)
        {
        }

        public void EvaluateRowCounters(List<DataRow> tabRows, ref int countSpm, ref int countSpmEdd, ref int countEddAdHoc)
        {
        }

        public List<DataRow> GetTabDataRows(List<Task> tasks, DataRow locationRow)
        {
            return new List<DataRow>();
        }

        /// <summary>
        /// Signature settings come first, then data sections, then depth sections; the final
        /// UpdateForLocation fills them all for the remembered location.
        /// </summary>
        private void SetupForm(Format format)
        {
            ucSignature1.RefreshSig();
            ucSignature1.SaveFolder = Path.GetTempPath();
            ucSignature1.SignatureName = "FIELD_SIGNATURE";
            ucSignature1.EDGEFormat = format;

            SetupDataSections(format);
            SetupDepthSections(format);
            UpdateForLocation(_locationRow);
        }

        /// <summary>
        /// Each descriptor's value is "Title|col1|col2…"; a value with fewer than two entries (no
        /// columns) is skipped. For "Field Data|TEMP|PH" the title is "Field Data" and the columns
        /// are TEMP and PH.
        /// </summary>
        private void SetupDataSections(Format format)
        {
            UserOptions userOptions = new UserOptions(GetType().Name, SyreRa.Common.CurrentUser.GetCurrentUser());
            var dataSections = userOptions.GetValue(GetFullValueName(DATA_SECTION));
            // Empty entries are dropped, so an empty descriptor list builds no sections.
            var descriptors = dataSections.CreatSVList('|', StringSplitOptions.RemoveEmptyEntries);

            foreach (var descriptor in descriptors)
            {
                var sectionValue = userOptions.GetValue(GetFullValueName("DATA_SECTION_" + descriptor));
                var columnNames = sectionValue.CreatSVList('|');
                if (columnNames.Count > 1)
                {

                    if (_dataSections.ContainsKey(descriptor))
                    {
                        // Removing and re-adding moves the control to the end of the panel, so the
                        // panel order follows the stored descriptor order.
                        flowLayoutPanel2.Controls.Remove(_dataSections[descriptor]);
                        flowLayoutPanel2.Controls.Add(_dataSections[descriptor]);
                        _dataSections[descriptor].SectionTitle = columnNames[0];
                        _dataSections[descriptor].DisplayColumns = columnNames.GetRange(1, columnNames.Count - 1);
                        _dataSections[descriptor].RefreshControl();
                    }
                    else
                    {
                        DataSection newSection = new DataSection();
                        // Starts two pixels narrower than the depth group box and 22 pixels high.
                        newSection.Size = new Size(_depthUltraExpandableGroupBox.Width - 2, 22);
                        flowLayoutPanel2.Controls.Add(newSection);
                        newSection.SectionName = descriptor;
                        newSection.SectionTitle = columnNames[0];
                        newSection.DisplayColumns = columnNames.GetRange(1, columnNames.Count - 1);
                        newSection.EdgeFormat = format;
                        newSection.SetupControl();
                        _dataSections.Add(descriptor, newSection);
                    }
                }
            }
            // The menu is built from every stored descriptor, including any skipped above for
            // having no columns.
            var drillSettingsTool = ultraToolbarsManager1.Tools["drill_settings"] as PopupMenuTool;
            SetupDataSectionsToolbar(descriptors, drillSettingsTool, ultraToolbarsManager1);
        }

        /// <summary>
        /// Tool keys must be unique in the manager, so an existing "data_section_&lt;name&gt;"
        /// button is reused and only missing ones are registered. Inserting at index i keeps
        /// section buttons above "new_section": for sections A and B the menu reads A, B, New
        /// Section.
        /// </summary>
        private void SetupDataSectionsToolbar(List<string> sections, PopupMenuTool popupMenuTool, UltraToolbarsManager toolbarManager)
        {

            if (popupMenuTool != null)
            {
                popupMenuTool.Tools.Clear();
                popupMenuTool.Tools.AddTool("new_section");
                for (int i = 0; i < sections.Count; i++)
                {
                    ButtonTool button = null;
                    if (toolbarManager.Tools.Exists("data_section_" + sections[i]))
                    {
                        button = toolbarManager.Tools["data_section_" + sections[i]] as ButtonTool;
                    }
                    else
                    {
                        button = new ButtonTool("data_section_" + sections[i]);
                        toolbarManager.Tools.Add(button);
                    }
                    button.SharedProps.Caption = sections[i];
                    button.SharedPropsInternal.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
                    popupMenuTool.Tools.InsertTool(i, button.Key);
                }
            }
        }

        /// <summary>
        /// Configures the grid, reloads depth sections from the options and redraws with no
        /// location code; UpdateForLocation later supplies the real one.
        /// </summary>
        private void SetupDepthSections(Format format)
        {
            _depthGridControl.SizeChanged += new EventHandler(_depthGridControl_SizeChanged);
            _depthGridControl.AutoExpandHeight = true;
            _depthGridControl.EDGEFormat = format;
            _depthGridControl.DepthWidthPercent = 7;
            UserOptions userOptions = new UserOptions(GetType().Name, SyreRa.Common.CurrentUser.GetCurrentUser());
            _formatSections = CreateDepthSections(userOptions);
            _depthGridControl.RefreshForm(_formatSections, string.Empty);
            // The group box follows the grid's height plus 40; a 260-pixel grid gives a 300-pixel
            // box.
            _depthUltraExpandableGroupBox.Height = 40 + _depthGridControl.Height;
            var drillSettingsTool = ultraToolbarsManager1.Tools["Settings_Tool"] as PopupMenuTool;
            SetupDepthSectionsToolbar(_formatSections, drillSettingsTool, ultraToolbarsManager1);
        }

        /// <summary>
        /// Returns an empty list when the option is empty; descriptors whose definitions fail to
        /// parse are left out without error.
        /// </summary>
        private List<DepthGridControl.FormatSection> CreateDepthSections(UserOptions userOptions)
        {
            var sections = new List<DepthGridControl.FormatSection>();

            if (userOptions != null)
            {
                string depthSections = userOptions.GetValue(GetFullValueName(DEPTH_SECTION));
                if (!string.IsNullOrEmpty(depthSections))
                {
                    string[] descriptors = depthSections.Split('|');
                    // Parse assigns this through its out parameter on every call, so the instance
                    // created here is never the one that is added.
                    DepthGridControl.FormatSection newSection = new DepthGridControl.FormatSection();
                    foreach (string descriptor in descriptors)
                    {
                        string sectionValue = userOptions.GetValue(GetFullValueName("DEPTH_SECTION_" + descriptor));
                        if (DepthGridControl.FormatSection.Parse(sectionValue, out newSection))
                        {
                            sections.Add(newSection);
                        }
                    }
                }
            }

            return sections;
        }

        /// <summary>
        /// Same menu scheme as the data sections: "new_depth_column" first, then one reused or
        /// newly registered "depth_column_&lt;name&gt;" button per section, inserted above it.
        /// </summary>
        private void SetupDepthSectionsToolbar(List<DepthGridControl.FormatSection> formatSections, PopupMenuTool popupMenuTool, UltraToolbarsManager toolbarManager)
        {
            if (popupMenuTool != null)
            {
                popupMenuTool.Tools.Clear();
                popupMenuTool.Tools.AddTool("new_depth_column");
                for (int i = 0; i < formatSections.Count; i++)
                {
                    ButtonTool button = null;
                    if (toolbarManager.Tools.Exists("depth_column_" + formatSections[i].SectionName))
                    {
                        button = toolbarManager.Tools["depth_column_" + formatSections[i].SectionName] as ButtonTool;
                    }
                    else
                    {
                        button = new ButtonTool("depth_column_" + formatSections[i].SectionName);
                        toolbarManager.Tools.Add(button);
                    }
                    button.SharedProps.Caption = formatSections[i].SectionName;
                    button.SharedPropsInternal.DisplayStyle = ToolDisplayStyle.TextOnlyAlways;
                    popupMenuTool.Tools.InsertTool(i, button.Key);
                }
            }
        }

        /// <summary>
        /// Needs _edgeFormat and its Edd set; for the data list the key reads "DepthForm|&lt;EDD
        /// name&gt;|DATA_SECTION", so layouts are stored per EDD.
        /// </summary>
        private string GetFullValueName(string valueName)
        {
            return string.Format("{0}|{1}|{2}", GetType().Name, _edgeFormat.Edd.Name, valueName);
        }

        void _depthGridControl_SizeChanged(object sender, EventArgs e)
        {
            // Keeps the group box sized to the grid whenever the grid resizes itself.
            _depthUltraExpandableGroupBox.Height = 40 + _depthGridControl.Height;
        }

        /// <summary>
        /// A location is shown only when exactly one is selected; none or several pass null.
        /// </summary>
        void UpdateForLocations(List<DataRow> locations)
        {
            DataRow location = null;
            if (locations != null && locations.Count == 1)
            {
                location = locations[0];
            }
            UpdateForLocation(location);
        }

        void UpdateForLocation(DataRow location)
        {
            // Stored first so later rebuilds after section edits can refresh for the same row.
            _locationRow = location;

            foreach(DataSection dataSection in _dataSections.Values)
            {
                dataSection.UpdateForLocation(location);
            }
            // With no location the grid is refreshed with an empty code.
            string locCode = location != null ? location["SYS_LOC_CODE"].ToString() : string.Empty;
            _depthGridControl.RefreshForm(_formatSections, locCode);
            _depthUltraExpandableGroupBox.Height = 40 + _depthGridControl.Height;
            // The signature can be used only when a location is shown.
            ucSignature1.Enabled = location != null;
            ucSignature1.DataRow = location;
        }

        private void UltraToolbarsManagerToolClick(object sender, ToolClickEventArgs e)
        {
            // The key is lowercased only for matching; the prefix branches below cut the
            // descriptor from the original key, so its case is kept.
            switch (e.Tool.Key.ToLower())
            {
                case "max_restore":
                    Main.GetInstance().MaximizeRestore();
                    break;
                case "save":
                    Main.GetInstance().SaveExistingEdd();
                    break;
                // Both toolbar tools keyed "New" land here.
                case ("new"):
                    CreateNewRecord();
                    break;
                case ("print"):
                    Print();
                    break;
                case ("new_section"):
                    // The dialog is created without an existing section; rebuilding only happens
                    // when it returns OK or Abort.
                    DataSectionForm newDataSectionForm = new DataSectionForm(_edgeFormat);
                    UserOptions newUserOptions = new UserOptions(GetType().Name, SyreRa.Common.CurrentUser.GetCurrentUser());
                    if (CreateEditDataSection(newDataSectionForm, newUserOptions))
                    {
                        SetupDataSections(_edgeFormat);
                        UpdateForLocation(_locationRow);
                    }
                    break;
                case ("new_depth_column"):
                    UserOptions newDepthFormat = new UserOptions(GetType().Name, SyreRa.Common.CurrentUser.GetCurrentUser());
                    if (CreateEditDepthSection(new DepthSectionSelector(_edgeFormat), newDepthFormat))
                    {
                        SetupDepthSections(_edgeFormat);
                        UpdateForLocation(_locationRow);
                    }
                    break;
                default:
                    UserOptions userOptions = new UserOptions(GetType().Name, SyreRa.Common.CurrentUser.GetCurrentUser());
                    if (e.Tool.Key.ToLower().StartsWith("depth_column_"))
                    {
                        // "depth_column_" is 13 characters, so "depth_column_Soil" yields "Soil".
                        string descriptor = e.Tool.Key.Substring(13);
                        string key = userOptions.GetValue(GetFullValueName("DEPTH_SECTION_" + descriptor));
                        DepthGridControl.FormatSection section = new DepthGridControl.FormatSection();
                        bool updateForm = false;
                        // A definition that no longer parses is dropped from the descriptor list
                        // without showing a dialog, then the grid is rebuilt.
                        if (DepthGridControl.FormatSection.Parse(key, out section))
                        {
                            updateForm = CreateEditDepthSection(new DepthSectionSelector(_edgeFormat, section), userOptions);
                        }
                        else
                        {
                            updateForm = true;
                            string depthSections = userOptions.GetValue(GetFullValueName(DEPTH_SECTION));
                            var sections = depthSections.CreatSVList('|');
                            sections.Remove(descriptor);
                            userOptions.SetValue(GetFullValueName(DEPTH_SECTION), sections.ToSVString("|"));
                        }
                        if (updateForm)
                        {
                            SetupDepthSections(_edgeFormat);
                            UpdateForLocation(_locationRow);
                        }
                    }
                    else if (e.Tool.Key.ToLower().StartsWith("data_section_"))
                    {
                        // "data_section_" is also 13 characters, so the same cut yields the
                        // descriptor.
                        string descriptor = e.Tool.Key.Substring(13);
                        userOptions = new UserOptions(GetType().Name, SyreRa.Common.CurrentUser.GetCurrentUser());

                        string key = userOptions.GetValue(GetFullValueName("DATA_SECTION_" + descriptor));
                        var sectionColumns = key.CreatSVList('|');
                        // The first stored entry is the title and the rest are the columns, as in
                        // SetupDataSections.
                        DataSectionForm dataSectionForm = new DataSectionForm(_edgeFormat, descriptor, sectionColumns[0], sectionColumns.GetRange(1, sectionColumns.Count - 1));
                        if (sectionColumns.Count > 1 && CreateEditDataSection(dataSectionForm, userOptions))
                        {
                            SetupDataSections(_edgeFormat);
                            UpdateForLocation(_locationRow);
                        }
                    }
                    break;
            }
        }

        /// <summary>
        /// Asks every data section to start a new record.
        /// </summary>
        private void CreateNewRecord()
        {
            foreach(DataSection dataSection in _dataSections.Values)
            {
                dataSection.CreateNewRecord(true);
            }
        }
        
        /// <summary>
        /// OK appends the section name to the list if absent and stores its definition; Abort
        /// removes the name and clears its definition; any other result changes nothing and returns
        /// false. With list "A|B", adding C stores "A|B|C"; with an empty list it stores just "C",
        /// with no leading separator.
        /// </summary>
        private bool CreateEditDepthSection(DepthSectionSelector depthSectionSelector, UserOptions userOptions)
        {
            bool updateForm = false;
            DialogResult result = depthSectionSelector.ShowDialog();
            if (DialogResult.OK == result)
            {
                string depthSections = userOptions.GetValue(GetFullValueName(DEPTH_SECTION));
                if (!depthSections.Split('|').Contains(depthSectionSelector.FormatSection.SectionName))
                {
                    if (depthSections.Length > 0)
                    {
                        depthSections += "|";
                    }
                    depthSections += depthSectionSelector.FormatSection.SectionName;
                    userOptions.SetValue(GetFullValueName(DEPTH_SECTION), depthSections);
                }
                string keyValue = GetFullValueName("DEPTH_SECTION_" + depthSectionSelector.FormatSection.SectionName);
                userOptions.SetValue(keyValue, depthSectionSelector.FormatSection.ToString());
                string section = userOptions.GetValue(GetFullValueName("DEPTH_SECTION_" + depthSectionSelector.FormatSection.SectionName));
                updateForm = true;
            }
            else if (DialogResult.Abort == result)
            {
                string depthSections = userOptions.GetValue(GetFullValueName(DEPTH_SECTION));
                var formatSections = depthSections.CreatSVList('|');
                formatSections.Remove(depthSectionSelector.FormatSection.SectionName);
                userOptions.SetValue(GetFullValueName(DEPTH_SECTION), formatSections.ToSVString("|"));
                userOptions.SetValue(GetFullValueName("DEPTH_SECTION_" + depthSectionSelector.FormatSection.SectionName), null);
                updateForm = true;
            }
            return updateForm;
        }

        /// <summary>
        /// Mirrors CreateEditDepthSection but stores "DisplayName|col1|col2…". On Abort the live
        /// control is also cleared, taken off the panel and forgotten, because SetupDataSections
        /// only adds and updates controls and never removes them.
        /// </summary>
        private bool CreateEditDataSection(DataSectionForm dataSectionForm, UserOptions userOptions)
        {
            bool updateForm = false;
            DialogResult result = dataSectionForm.ShowDialog();
            if (DialogResult.OK == result)
            {
                string depthSections = userOptions.GetValue(GetFullValueName(DATA_SECTION));
                if (!depthSections.Split('|').Contains(dataSectionForm.SectionName))
                {
                    if (depthSections.Length > 0)
                    {
                        depthSections += "|";
                    }
                    depthSections += dataSectionForm.SectionName;
                    userOptions.SetValue(GetFullValueName(DATA_SECTION), depthSections);
                }
                var sectionParams = new List<string> { dataSectionForm.DisplayName };
                sectionParams.AddRange(dataSectionForm.SectionColumns);
                userOptions.SetValue(GetFullValueName("DATA_SECTION_" + dataSectionForm.SectionName), sectionParams.ToSVString("|"));
                updateForm = true;
            }
            else if (DialogResult.Abort == result)
            {
                string dataSections = userOptions.GetValue(GetFullValueName(DATA_SECTION));
                var formatSections = dataSections.CreatSVList('|');
                formatSections.Remove(dataSectionForm.SectionName);
                userOptions.SetValue(GetFullValueName(DATA_SECTION), formatSections.ToSVString("|"));
                userOptions.SetValue(GetFullValueName("DATA_SECTION_" + dataSectionForm.SectionName), null);
                if (_dataSections.ContainsKey(dataSectionForm.SectionName))
                {
                    var section = _dataSections[dataSectionForm.SectionName];
                    section.ClearControl();
                    flowLayoutPanel2.Controls.Remove(section);
                    _dataSections.Remove(dataSectionForm.SectionName);
                }
                updateForm = true;
            }
            return updateForm;
        }
    }
}
