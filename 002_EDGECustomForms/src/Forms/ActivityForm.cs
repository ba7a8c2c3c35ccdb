/*
 * Shows and edits activity records from the EDD table "LocationParameter_v1" for the one location
 * picked in the framework's location chooser. The user's chosen activity sections are kept in
 * UserOptions, and each one becomes an ActivityControl inside flowLayoutPanel2. When a location is
 * shown, its activity rows are grouped by measurement date so the user can page through them. The
 * header proxy controls, the status-message panel and the signature control all follow the
 * selected date. Changes made in the header are pushed down to every section control, and the
 * Updating flag stops that push from running while the header is being filled from code.
 */
using SyreRa.EDGE;
using SyreRa.EDGE.Forms;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.IO;
using EDGE.CustomForms.Helpers;
using EDGE.CustomForms.Controls;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.Printing;

namespace EDGE.CustomForms.Forms
{
    public partial class ActivityForm : Form, SyreRa.EDGE.Forms.ITabForm, SyreRa.EDGE.Forms.ITab, SyreRa.EDGE.ISnapshot, SyreRa.EDGE.Forms.ITabFormDataStatus
    {
        /// <summary>
        /// Setup is delayed until the form is both visible and has a format; whichever of
        /// format-open or tab-select sees that first runs SetupForm and clears this flag.
        /// </summary>
        private bool _firstLoad = true;
        /// <summary>
        /// Starts true and is never changed in this class, so UpdateForLocation always rebuilds the
        /// date index.
        /// </summary>
        private bool _userHeaderPaging = true;
        private const string COLUMN_TASK = "task_code";
        private const string COLUMN_MEASURED_BY = "measured_by";
        private const string COLUMN_MEASURED_DATE = "measurement_date";
        /// <summary>
        /// The filter column that GetActivityRows matches against each section control's Activity
        /// name.
        /// </summary>
        private const string COLUMN_ACTIVITY_TYPE = "activity_type";
        private const string COLUMN_STATUS_MESSAGE = "status_message";
        private const string SYS_LOC_CODE = "sys_loc_code";
        /// <summary>
        /// Base option name. The section list is stored under it, and each section's settings under
        /// it plus "_" plus the section name.
        /// </summary>
        private const string ACTIVITY_FORM = "activity_form";

        /// <summary>
        /// Maps each distinct measurement_date string to the first activity row found with that
        /// date. Its key order backs the page numbers of _pageNavigationControl.
        /// </summary>
        private Dictionary<string, DataRow> _activitiesDates = new Dictionary<string, DataRow>(); 

        private Format _edgeFormat;
        /// <summary>
        /// The location currently shown, or null. The header change handlers and
        /// ActivityForm_RowChanged do nothing while it is null.
        /// </summary>
        private DataRow _locationRow;
        /// <summary>
        /// The date key of the page now shown, or null when there is no paging (one date or fewer).
        /// </summary>
        private string _dateQuery;
        private bool tabSelected;
        /// <summary>
        /// Set while the header controls are being filled from code, so their change events do not
        /// write the values back into the section controls.
        /// </summary>
        private bool Updating;

        public ActivityForm()
        {
            InitializeComponent();
        }

        #region Event Handlers
        /// <summary >
        /// Event Handler for Framework after an EDD Close.
        /// </summary>
        public void Handler_AfterEddClosed(object sender, SyreRa.EDGE.EventArgsEdd e)
        {
            //No Implementation necessary for this handler.  Framework will call this method after an EDD is closed.
        }

        /// <summary>
        /// Event Handler for Framework after an EDD opens.
        /// </summary>
        public void Handler_AfterEddOpen(object sender, SyreRa.EDGE.EventArgsEdd e)
        {
            // Turns the form back on once an EDD is open; location updates are skipped while the
            // form is disabled.
            this.Enabled = true;
        }

        /// <summary>
        /// Event Handler for Framework after an Edge Format opens.
        /// </summary>
        public void Handler_AfterFormatOpened(object sender,  SyreRa.EDGE.EventArgsFormat e)
        {
            // Keeps the format even when setup is delayed, so Handler_AfterTabSelected can use it
            // later.
            _edgeFormat = e.Format;

            // Setup needs the form to be visible; if it is hidden here, the first tab selection
            // while visible does the setup instead.
            if (_firstLoad && this.Visible)
            {
                SetupForm(e.Format);
                _firstLoad = false;
            }
        }

        /// <summary>
        /// Event Handler for Framework after a location filter is changed.
        /// </summary>
        public void Handler_AfterLocationFilterChanged(object sender, SyreRa.EDGE.EventArgsLocationFilter e)
        {
            //No Implementation necessary for this handler.  Framework will call this method after a location filter is changed.
        }

        /// <summary>
        /// Event Handler for Framework after a location is selected.
        /// </summary>
        public void Handler_AfterLocationSelected(object sender, SyreRa.EDGE.IApplicationComponentLocationChooser locationChooser)
        {
            // Location changes made while another tab is active are ignored; selecting this tab
            // later reloads from the chooser's current selection.
            if (tabSelected && this.Enabled)
            {
                UpdateForLocations(locationChooser.GetSelectedLocations());
            }
        }

        /// <summary>
        /// Event Handler for Framework after a tab is selected.
        /// </summary>
        public void Handler_AfterTabSelected(object sender, SyreRa.EDGE.Forms.ITabForm selectedTab)
        {
            if (_firstLoad && this.Visible)
            {
                // Uses the format stored by Handler_AfterFormatOpened, because this event does not
                // carry one.
                SetupForm( _edgeFormat);
                _firstLoad = false;
            }

            if (selectedTab.Equals(this))
            {
                tabSelected = true;

                // Reloads from the chooser each time the tab is brought forward, so the view
                // catches up with selections made elsewhere.
                if (Main.GetInstance().GetLocationChooser().GetSelectedLocations() != null && this.Enabled)
                {
                    UpdateForLocations(Main.GetInstance().GetLocationChooser().GetSelectedLocations());
                }
            } else if (tabSelected)
            {
                // Leaving the tab turns off location tracking until this tab is selected again.
                tabSelected = false;
            }
        }

        /// <summary>
        /// Event Handler for Framework after a task filter change
        /// </summary>
        public void Handler_AfterTaskFilterChanged(object sender, EventArgsTaskFilter e)
        {
            //No Implementation necessary for this handler.  Framework will call this method after a task filter change.
        }

        /// <summary>
        /// Event Handler for Framework before an EDD open.
        /// </summary>
        public void Handler_BeforeEddOpen(object sender, EventArgsEdd e)
        {
            //No Implementation necessary for this handler.  Framework will call this method before an EDD is opened.
        }

        /// <summary>
        /// Event Handler for Framework before an EDD is saved.
        /// </summary>
        public void Handler_BeforeEddSave(object sender, EventArgsEdd e)
        {
            //No Implementation necessary for this handler.  Framework will call this method before an EDD is saved.
        }
        #endregion


        /// <summary>
        /// Handles every toolbar button by lower-cased key. Fixed keys cover window, save, new,
        /// print and new-section actions; keys that begin with "activity_section_" edit or remove a
        /// stored section.
        /// </summary>
        private void UltraToolbarsManager1ToolClick(object sender, Infragistics.Win.UltraWinToolbars.ToolClickEventArgs e)
        {
            // Saved first because SetupForm ends with UpdateForLocation(null), which clears
            // _locationRow; this copy lets the same location be shown again after the rebuild.
            DataRow shownLocation = _locationRow;
            switch (e.Tool.Key.ToLower())
            {
                case "max_restore":
                    Main.GetInstance().MaximizeRestore();
                    break;
                case "save":
                    Main.GetInstance().SaveExistingEdd();
                    break;
                case "new":
                    // Creates a new activity for the location now shown; CreateNewActivity refuses
                    // to run when no location is shown.
                    CreateNewActivity( _locationRow);
                    break;
                case "print":
                    Print();
                    break;
                case "new_section":
                    ActivitySectionSelector newSelector = new ActivitySectionSelector(_edgeFormat);
                    // Runs only when the selector dialog returns OK; any other result leaves the
                    // options unchanged.
                    if (DialogResult.OK == newSelector.ShowDialog())
                    {
                        UserOptions options = new UserOptions(this.GetType().Name, SyreRa.Common.CurrentUser.GetCurrentUser());
                        // The stored list is pipe-separated, e.g. "pH|Turbidity".
                        string sections = options.get_GetValue(GetFullValueName(ACTIVITY_FORM));
                        if (!sections.Contains(newSelector.Activity))
                        {
                            // Adds a separator only when the list already has entries, so the
                            // first section is stored as "pH" and not "|pH".
                            if (sections.Length > 0) sections += "|";
                            sections += newSelector.Activity;
                            options.SetValue(GetFullValueName(ACTIVITY_FORM), sections);

                            // Section settings are stored as
                            // "name|complexLayout|codePlusRemarkTitle". SetupForm reads them back
                            // by index 1 and 2 and compares each with bool.TrueString, ignoring
                            // case.
                            options.SetValue(GetFullValueName(ACTIVITY_FORM + "_" + newSelector.Activity),
                                String.Format("{0}|{1}|{2}", newSelector.Activity, newSelector.ComplexLayout, newSelector.CodePlusRemarkTitle));
                            
                        }
                        // Clears the display, rebuilds the section controls and toolbar from the
                        // updated options, then shows the saved location again.
                        UpdateForLocation(null, true);
                        SetupForm(_edgeFormat);
                        UpdateForLocation(shownLocation, true);
                    }
                    break;
                default:
                    if (e.Tool.Key.ToLower().StartsWith("activity_section_"))    {
                        UserOptions editOptions = new UserOptions(this.GetType().Name, SyreRa.Common.CurrentUser.GetCurrentUser());
                        // Strips the 17-character "activity_section_" prefix. For example, key
                        // "activity_section_pH" gives "pH". The original key is used here, so the
                        // section name keeps its case.
                        string editSectionName = e.Tool.Key.Substring(17);
                        List<string> sectionParts = ExtensionMethods.CreatSVList(editOptions.get_GetValue(GetFullValueName(ACTIVITY_FORM + "_" + editSectionName)), '|');
                        // Only a well-formed three-part entry opens the editor. Any other stored
                        // value falls to the else branch, which removes the section.
                        if (sectionParts.Count == 3)
                        {
                            // Starts the editor with the stored layout and title flags converted
                            // back to bools.
                            ActivitySectionSelector editor = new ActivitySectionSelector(_edgeFormat, editSectionName, String.Equals(sectionParts[1], bool.TrueString, StringComparison.CurrentCultureIgnoreCase), String.Equals(sectionParts[2], bool.TrueString, StringComparison.CurrentCultureIgnoreCase));
                            DialogResult result = editor.ShowDialog();
                            // Abort from the editor means delete: the name is removed from the
                            // list and its settings value is set to null.
                            if (DialogResult.Abort == result)
                            {
                                string sectionsList = editOptions.get_GetValue(GetFullValueName(ACTIVITY_FORM));
                                List<string> sectionsListParsed = ExtensionMethods.CreatSVList(sectionsList, '|');
                                sectionsListParsed.Remove(editor.Activity);
                                editOptions.SetValue( GetFullValueName(ACTIVITY_FORM), sectionsListParsed.ToSVString("|"));
                                editOptions.SetValue(GetFullValueName(ACTIVITY_FORM + "_" + editor.Activity), null);
                                UpdateForLocation(null, true);
                                SetupForm(_edgeFormat);
                                UpdateForLocation( shownLocation, true);
                            }
                            else if (DialogResult.OK == result)
                            {
                                UserOptions saveOptions = new UserOptions(this.GetType().Name, SyreRa.Common.CurrentUser.GetCurrentUser());
                                string savedSections = saveOptions.get_GetValue(GetFullValueName(ACTIVITY_FORM));
                                if (!savedSections.Contains(editor.Activity))
                                {
                                    if (savedSections.Length > 0) savedSections += "|";
                                    savedSections += editor.Activity;
                                    saveOptions.SetValue(GetFullValueName(ACTIVITY_FORM), savedSections);
                                }

                                saveOptions.SetValue(GetFullValueName(ACTIVITY_FORM + "_" + editor.Activity),
                                    String.Format("{0}|{1}|{2}", editor.Activity, editor.ComplexLayout, editor.CodePlusRemarkTitle));
                                UpdateForLocation(null, true);
                                SetupForm(_edgeFormat);
                                UpdateForLocation(shownLocation, true);
                            }
                        }
                        else
                        {
                            // A malformed or missing settings entry removes the section from the
                            // list and clears its value, without asking the user.
                            UserOptions deleteOptions = new UserOptions(this.GetType().Name, SyreRa.Common.CurrentUser.GetCurrentUser());
                            string sectionsList = deleteOptions.get_GetValue(GetFullValueName(ACTIVITY_FORM));
                            List<string> sectionsListParsed = ExtensionMethods.CreatSVList(sectionsList, '|');
                            sectionsListParsed.Remove(editSectionName);
                            deleteOptions.SetValue(GetFullValueName(ACTIVITY_FORM), sectionsListParsed.ToSVString("|"));
                            deleteOptions.SetValue(GetFullValueName(ACTIVITY_FORM + "_" + editSectionName), null);
                            UpdateForLocation(null, true);
                            SetupForm(_edgeFormat);
                            UpdateForLocation(shownLocation, true);
                        }
                    }
                    break;
            }
        }

        /// <summary>
        /// Rebuilds the given popup menu with one button per section followed by "new_section". A
        /// null menu is skipped.
        /// </summary>
        private void SetupActivityToolbar(List<string> sections, Infragistics.Win.UltraWinToolbars.PopupMenuTool popupMenuTool, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager toolbarManager)
        {
            if (popupMenuTool != null)
            {
                // Removes the tool instances from this menu only. Buttons made earlier stay
                // registered in the manager and are reused by key below.
                popupMenuTool.Tools.Clear();
                popupMenuTool.Tools.AddTool("new_section");
                // InsertTool at index x puts the section buttons in list order before
                // "new_section", which was added first. With sections A and B the menu becomes A,
                // B, new_section.
                for (int x = 0; x < sections.Count; x++)
                {
                    Infragistics.Win.UltraWinToolbars.ButtonTool analyteTool = null;
                    // A manager cannot hold two tools with the same key, so an existing button for
                    // this section is reused rather than added again.
                    if (toolbarManager.Tools.Exists("activity_section_" + sections[x]))
                    {
                        analyteTool = toolbarManager.Tools["activity_section_" + sections[x]] as Infragistics.Win.UltraWinToolbars.ButtonTool;
                    }
                    else
                    {
                        analyteTool = new Infragistics.Win.UltraWinToolbars.ButtonTool("activity_section_" + sections[x]);  
                        toolbarManager.Tools.Add(analyteTool);
                    }

                    // The caption is set on every rebuild, so a reused button shows the current
                    // section name.
                    analyteTool.SharedProps.Caption = sections[x];
                    analyteTool.SharedPropsInternal.DisplayStyle = Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways;

                    popupMenuTool.Tools.InsertTool(x, analyteTool.Key);
                }
            }
        }

        #region Methods
        /// <summary>
        /// Opens the print preview for the document bound in the designer to flowLayoutPanel1. The
        /// page navigator and the signature buttons are hidden while the dialog is open so they do
        /// not print.
        /// </summary>
        public void Print()
        {
            bool oldsetting = _pageNavigationControl.Visible;
            _pageNavigationControl.Visible = false;
            ucSignature1.HideButtons(true);
            _ultraPrintPreviewDialog.ShowDialog();
            ucSignature1.HideButtons(false);
            // Restores the navigator's earlier visibility rather than forcing it on, because it is
            // hidden whenever there is one date or fewer.
            _pageNavigationControl.Visible = oldsetting;
        }

        public Form Form
        {
            get
            {
                return this;
            }
        }

        /// <summary>
        /// Returns a new ToolTip.
        /// </summary>
        public ToolTip GetToolTip()
        {
            // Each call builds a new ToolTip instance.
            return new ToolTip();
        }

        public List<Image> GetImagesToPrint(DataRow locationRow)
        {
            // Returns a new empty list whatever row is passed.
            return new List<Image>();
        }

        /// <summary>
        /// Leaves countErrors unchanged.
        /// </summary>
        public void EvaluateErrorCounter(List<DataRow> tabRows, ref int countErrors)
        {
            
        }

        /// <summary>
        /// Leaves all three counters unchanged.
        /// </summary>
        public void EvaluateRowCounters(List<DataRow> tabRows, ref int countSpm, ref int countSpmEdd, ref int countEddAdHoc)
        {

        }
        #endregion

        #region Tab Data Rows

        public List<DataRow> GetTabDataRows(List<SyreRa.EDGE.Task> tasks, DataRow locationRow)
        {
            // Returns a new empty list whatever tasks or location are passed.
            return new List<DataRow>();
        }
#endregion

        #region UI Update
        /// <summary>
        /// Only an exact single selection is shown. No selection, or two or more locations, shows
        /// nothing (null).
        /// </summary>
        private void UpdateForLocations( List<DataRow> locations)
        {
            DataRow locationRow = null;
            if (locations != null && locations.Count  == 1)
            {
                locationRow = locations[0];
            }
            // displayFirst is false, so when there are several dates the last key is shown.
            UpdateForLocation(locationRow, false);
        }

        /// <summary>
        /// Central refresh. It rebuilds the date index for the location, chooses the page to show,
        /// and updates the section controls, header, messages and signature to match. Passing null
        /// clears everything.
        /// </summary>
        private void UpdateForLocation(DataRow locationRow, bool displayFirst = true)
        {

            _locationRow = locationRow;
            // Cleared at the start so a null location or an empty result leaves no dates from the
            // location shown before.
            _activitiesDates.Clear();
            // If there are multiple sample headers, load in dates available, otherwise load in current date record.
            if (_userHeaderPaging)
            {

                DataRow[] activitiesRows = GetActivityRows(locationRow);
                _activitiesDates.Clear();
                foreach (DataRow activityRow in activitiesRows)
                {
                    // Only the first row found for each date is kept. For example, rows dated D1,
                    // D1, D2 give two pages: D1 (its first row) and D2.
                    if (!_activitiesDates.ContainsKey(activityRow[COLUMN_MEASURED_DATE].ToString()))
                    {
                        _activitiesDates.Add(activityRow[COLUMN_MEASURED_DATE].ToString(), activityRow);
                    }
                }
                _pageNavigationControl.PageTotal = (_activitiesDates.Count);
            }
            // Paging is used only with two or more dates. With one date or none, the controls show
            // the location without a date filter.
            if (_activitiesDates.Count > 1)
            {
                _pageNavigationControl.Visible = true;
                // Get the first (or last) date to throw in the query to filter sample rows.
                _dateQuery = displayFirst ? _activitiesDates.Keys.First() : _activitiesDates.Keys.Last();

                // Update the sample control with location, date, and depth.
                foreach (ActivityControl activityControl in (from c in flowLayoutPanel2.Controls.OfType<ActivityControl>() select c).ToList())
                {
                    activityControl.UpdateForLocation(locationRow, _dateQuery);
                }
            }
            else
            {
                _pageNavigationControl.Visible = false;
                _dateQuery = null;

                // Update the sample control with location, date, and depth.
                foreach (ActivityControl activityControl in (from c in flowLayoutPanel2.Controls.OfType<ActivityControl>() select c).ToList())
                {
                    activityControl.UpdateForLocation(locationRow);
                }
            }


            // Update the GridSampleHeader's row with either the first date or the date slected by the user.

            if (_activitiesDates.Count > 1)
            {
                // _dateQuery is always a key of _activitiesDates here because it was just taken
                // from the same keys.
                UpdateHeader(_activitiesDates[_dateQuery]);
            }
            else
            {
                // With one date or none, the header is filled from the activity rows directly and
                // not from the date index.
                UpdateHeaderFromLocation(locationRow);
            }


            // Update status message
            if (_activitiesDates.Count > 1)
            {
                UpdateMessagePanel(locationRow, _dateQuery);
            }
            else
            {
                UpdateMessagePanel(locationRow, null);
            }

            // The signature can be used only while a location is shown, and it is tied to that
            // location row.
            ucSignature1.Enabled = (!(locationRow == null));
            ucSignature1.DataRow = locationRow;
        }

        /// <summary>
        /// Fills the header from the location's activity rows, or resets and disables it when there
        /// are none. Updating is held true throughout so header change events do not write back to
        /// the sections.
        /// </summary>
        private void UpdateHeaderFromLocation(DataRow locationRow)
        {
            Updating = true;

            DataRow[] activitiesRows = GetActivityRows(locationRow);

            if (activitiesRows.Length > 0)
            {
                // Uses the last row that Select returned.
                DataRow firstRow = activitiesRows[activitiesRows.Length - 1];

                // Determine if we show headers or not.
                _measuredByProxyControl.DisplayRow(firstRow);
                _measuredByProxyControl.Enabled = true;

                _taskProxyControl.DisplayRow(firstRow);
                // The task code is shown read-only; the other three header fields stay editable.
                _taskProxyControl.Enabled = false;

                _measuredTimeProxyControl.DisplayRow(firstRow);
                _measuredTimeProxyControl.Enabled = true;

                _measuredDateProxyControl.DisplayRow(firstRow);
                _measuredDateProxyControl.Enabled = true;

                bool measuredByConflict = false;
                bool measuredDateConflict = false;
                for (int x = 1; x < activitiesRows.Length; x++)
                {
                    if (!measuredByConflict && firstRow[COLUMN_MEASURED_BY] != activitiesRows[x][COLUMN_MEASURED_BY])
                    {
                        if (measuredDateConflict)
                        {
                            break;
                        }
                        measuredByConflict = true;
                    }

                    if (!measuredDateConflict && firstRow[COLUMN_MEASURED_DATE] != activitiesRows[x][COLUMN_MEASURED_DATE])
                    {
                        if (measuredByConflict)
                        {
                            break;
                        }
                        measuredDateConflict = true;
                    }
                }
            }
            else
            {
                // With no rows, every header field is cleared and disabled, so nothing can be
                // typed for a location that has no activity.
                _measuredByProxyControl.Reset();
                _taskProxyControl.Reset();
                _measuredTimeProxyControl.Reset();
                _measuredDateProxyControl.Reset();

                _taskProxyControl.Enabled = _measuredTimeProxyControl.Enabled = _measuredDateProxyControl.Enabled =
                    _measuredByProxyControl.Enabled = false;
            }

            Updating = false;
        }

        /// <summary>
        /// Same header filling as UpdateHeaderFromLocation, but for one chosen activity row; a null
        /// row clears and disables the header.
        /// </summary>
        private void UpdateHeader(DataRow activityRow)
        {
            Updating = true;

            if (activityRow != null)
            {
                // Determine if we show headers or not.
                _measuredByProxyControl.DisplayRow(activityRow);
                _measuredByProxyControl.Enabled = true;

                
                _taskProxyControl.DisplayRow(activityRow);
                _taskProxyControl.Enabled = false;

                
                _measuredTimeProxyControl.DisplayRow(activityRow);
                _measuredTimeProxyControl.Enabled = true;

                
                _measuredDateProxyControl.DisplayRow(activityRow);
                _measuredDateProxyControl.Enabled = true;
            }
            else
            {
                _measuredByProxyControl.Reset();
                _taskProxyControl.Reset();
                _measuredTimeProxyControl.Reset();
                _measuredDateProxyControl.Reset();

                _taskProxyControl.Enabled = _measuredTimeProxyControl.Enabled = _measuredDateProxyControl.Enabled =
                    _measuredByProxyControl.Enabled = false;
            }

            Updating = false;
        }

        /// <summary>
        /// Collects the distinct, non-empty status_message values from the location's activity
        /// rows. When dateSearch is given, only rows whose measurement_date text equals it are
        /// used. Rows with a null date are always skipped.
        /// </summary>
        private void UpdateMessagePanel(DataRow locationRow, string dateSearch = null)
        {
            List<string> messages = new List<string>();

                DataRow[] activitiesRow = GetActivityRows(locationRow);


                    foreach (DataRow activityRow in activitiesRow)
                    {
                        if (!activityRow.IsNull(COLUMN_MEASURED_DATE))
                        {
                            if (dateSearch == null || (activityRow[COLUMN_MEASURED_DATE].ToString().Equals(dateSearch)))
                            {
                                    if (!String.IsNullOrEmpty(activityRow[COLUMN_STATUS_MESSAGE].ToString()) && !messages.Contains(activityRow[COLUMN_STATUS_MESSAGE].ToString()))
                                    {
                                        messages.Add(activityRow[COLUMN_STATUS_MESSAGE].ToString());
                                    }

                                
                            }
                        }
                    }


            // The message group is hidden when there are no messages. Each message is followed by
            // a blank line.
            _messageUltraExpandableGroupBox.Visible = messages.Count > 0;
            _messageRichTextBox.Clear();
            foreach (string message in messages)
            {
                _messageRichTextBox.AppendText(message + "\n\n");
            }
           
        }

        private void PageNavigationControl_PageChange(object sender, NavigationControl.PageChangeEventArgs e)
        {
            // Page numbers start at 1, so page 2 of dates D1, D2, D3 selects D2.
            _dateQuery = _activitiesDates.Keys.ElementAt(e.PageNumber - 1);

            // Update the sample control with the new date and time

            foreach (ActivityControl activityControl in (from c in flowLayoutPanel2.Controls.OfType<ActivityControl>() select c).ToList())
            {
                activityControl.UpdateForLocation(_locationRow, _dateQuery);

                // Update layout
                UpdateMessagePanel(_locationRow, _dateQuery);

                // Update the GridSampleHeaders row with the new sample date.
                // Because header drop downs grab list from the Format, grabbing the new date causes re-sorting.  By doing it in this order, list contains all values and then fills in order.

                UpdateHeader(_activitiesDates[_dateQuery]);
            }
        }

        /// <summary>
        /// Subscribed to row changes on "LocationParameter_v1" in SetupForm, so edits to status
        /// messages show up right away for the current location and page.
        /// </summary>
        private void ActivityForm_RowChanged(object sender, DataRowChangeEventArgs e)
        {
            if (_locationRow != null)
            {
                UpdateMessagePanel(_locationRow, _dateQuery);
            }
        }
        #endregion

        #region Form Setup
        /// <summary>
        /// Rebuilds the form from the stored sections. It resets the signature, disposes the old
        /// section controls, creates one ActivityControl per stored section name, rebuilds the
        /// section menu, binds the header to the format and clears the display. The tool handler
        /// calls it again each time the section list changes.
        /// </summary>
        private void SetupForm(Format format)
        {
            ucSignature1.RefreshSig();
            ucSignature1.SaveFolder = System.IO.Path.GetTempPath();
            ucSignature1.SignatureName = "ACTIVITY_SIGNATURE";
            ucSignature1.EDGEFormat = _edgeFormat;

            List<ActivityControl> controlsToDelete = (from c in flowLayoutPanel2.Controls.OfType<ActivityControl>() select c).ToList();
            // Removes each old control from the panel before disposing it; walking backward keeps
            // the list indexes valid.
            for (int x = controlsToDelete.Count - 1; x >= 0; x--)
            {
                flowLayoutPanel2.Controls.Remove(controlsToDelete[x]);
                controlsToDelete[x].Dispose();
            }

            UserOptions options = new UserOptions(this.GetType().Name, SyreRa.Common.CurrentUser.GetCurrentUser());
            string sectionsOption = options.get_GetValue(GetFullValueName(ACTIVITY_FORM));
            List<string> sectionsNames = new List<string>();
            if (!string.IsNullOrEmpty(sectionsOption))
            {
                sectionsNames = ExtensionMethods.CreatSVList(sectionsOption, '|');
                foreach (string sectionName in sectionsNames)
                {
                    ActivityControl activityControl = new ActivityControl();
                    // 679 matches the width of the designer's group boxes in the same column.
                    activityControl.Width = 679;
                    flowLayoutPanel2.Controls.Add(activityControl);
                    // Set after the control is added to the panel and before SetupControl runs.
                    activityControl.MinLabelWidth = 600;
                    string optionValue = options.get_GetValue(GetFullValueName(ACTIVITY_FORM + "_" + sectionName));
                    if (!string.IsNullOrEmpty(optionValue))
                    {
                        List<string> optionValueParts = ExtensionMethods.CreatSVList(optionValue, '|');
                        if (optionValueParts.Count == 3)
                        {
                            if (String.Equals(optionValueParts[1], bool.TrueString, StringComparison.CurrentCultureIgnoreCase))
                            {
                                // "Complex layout" true turns on the date/time, measured-by,
                                // remark and unit parts of the section together.
                                activityControl.ShowDateTime = activityControl.ShowMeasuredBy = activityControl.ShowRemark = activityControl.ShowUnit = true;
                            }
                            if (String.Equals(optionValueParts[2], bool.TrueString, StringComparison.CurrentCultureIgnoreCase))
                            {
                                activityControl.IncludeCodeInTitle = true;
                            }
                        }
                    }
                    activityControl.EdgeFormat = format;
                    activityControl.Activity = sectionName;
                    // Called only after EdgeFormat and Activity are set, since both were assigned
                    // just above.
                    activityControl.SetupControl();
                }
            }

            // The designer's "drill_settings" popup, captioned "Activity Sections", holds the
            // per-section buttons.
            Infragistics.Win.UltraWinToolbars.PopupMenuTool oldToolMenu = ultraToolbarsManager1.Tools["drill_settings"] as Infragistics.Win.UltraWinToolbars.PopupMenuTool;
            SetupActivityToolbar(sectionsNames, oldToolMenu, ultraToolbarsManager1);

            
            _measuredByProxyControl.EdgeFormat = _edgeFormat;
            _measuredTimeProxyControl.EdgeFormat = _edgeFormat;
            _measuredDateProxyControl.EdgeFormat = _edgeFormat;

            _taskProxyControl.EdgeFormat = _edgeFormat;



            // Header edits are sent to every section control through these handlers; the casts
            // assume the proxy types set in the designer (TextBoxDropDown and Date).
            _measuredByProxyControl.ProxyFormControl.TextChanged += MeasuredByProxyControlTextChanged;

            (_measuredDateProxyControl.ProxyFormControl as UltraDateTimeEditor).ValueChanged += MeasuredDateProxyControlValueChanged;
            format.Edd.Tables["LocationParameter_v1"].RowChanged += ActivityForm_RowChanged;

            // Ends with nothing shown; callers that want a location shown call UpdateForLocation
            // again afterwards.
            UpdateForLocation(null, true);
        }

        /// <summary>
        /// Builds a DataTable.Select filter for the location and all current section types. For
        /// example, code L1 with sections A and B gives "sys_loc_code = 'L1' and (activity_type =
        /// 'A' or activity_type = 'B')".
        /// </summary>
        private DataRow[] GetActivityRows(DataRow locationRow)
        {
            StringBuilder searchBuilder = new StringBuilder();
            foreach (ActivityControl sampleControl in (from c in flowLayoutPanel2.Controls.OfType<ActivityControl>() select c).ToList())
            {
                if (searchBuilder.Length == 0)
                {
                    searchBuilder.Append(" and (");
                }
                else
                {
                    searchBuilder.Append(" or ");
                }

                searchBuilder.Append(string.Format("{0} = '{1}'", COLUMN_ACTIVITY_TYPE, EscapeFilterValue(sampleControl.Activity)));
            }
            if (searchBuilder.Length > 0)
            {
                searchBuilder.Append(")");
            }

            // With no location, an empty code, or no sections, no query is run and an empty array
            // is returned.
            if (locationRow != null && !locationRow.IsNull(SYS_LOC_CODE) && !String.IsNullOrEmpty(locationRow[SYS_LOC_CODE].ToString()) && searchBuilder.Length > 0)
            {
                string query = String.Format("{0} = '{1}'{2}", SYS_LOC_CODE, EscapeFilterValue(locationRow[SYS_LOC_CODE].ToString()), searchBuilder.ToString());

                return _edgeFormat.Edd.Tables["LocationParameter_v1"].Select(query);
            }
            return new DataRow[0];
        }

        /// <summary>
        /// Doubles single quotes so the value stays inside its quoted filter literal; for example,
        /// O'Neil becomes O''Neil. Null stays null.
        /// </summary>
        private static string EscapeFilterValue(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }

        /// <summary>
        /// Adds a new activity record to every section for the given location. When the EDD option
        /// requires one, a task is chosen first, and the view then moves to the last date page.
        /// </summary>
        private void CreateNewActivity(DataRow locationRow)
        {
            if (locationRow == null)
            {
                MessageBox.Show("Please select or create a location");
                return;
            }
            if (_locationRow.IsNull(SYS_LOC_CODE) || string.IsNullOrEmpty(_locationRow[SYS_LOC_CODE].ToString()))
            {
                MessageBox.Show("Location row must have a valid sys_loc_code");
                return;
            }

            // If tasks are required by the developer, then we need a task row selected from the bottom task bar to enter data.
            string targetTask = null;
            bool requiresTask = SyreRa.EDGE.OptionsEdge.GetInstance().EddTaskCodeRequired;
            if (requiresTask)
            {
                if (Main.GetInstance().GetTaskChooser().GetTask() == null)
                {
                    List<Task> tasks = Main.GetInstance().GetTaskChooser().GetTasks();
                    // Lets the user pick or create a task; a null result cancels the whole
                    // operation.
                    if (SyreRa.EDGE.Helpers.TaskHelper.SelectOrCreate(ref _edgeFormat, true, "Please select or create a task first.", true, ref tasks) == null)
                    {
                        return;
                    }
                }
                targetTask = Main.GetInstance().GetTaskChooser().GetTask().TaskCode.ToString();
            }

            // Create the table row with the Sample control zero index.
            bool mainContainsCode = false;
            foreach (ActivityControl currentActivity in (from c in flowLayoutPanel2.Controls.OfType<ActivityControl>() select c).ToList())
            {
                // Each section reports back a bool. If every section returns false, the loop below
                // calls NewActivity again on all of them with the second argument true.
                bool containsCode = currentActivity.NewActivity(targetTask);
                // Equivalent to mainContainsCode || containsCode: once any section returns true,
                // the flag stays true.
                mainContainsCode = mainContainsCode ? true : containsCode;
            }
            if (!mainContainsCode)
            {
                foreach (ActivityControl currentActivity in (from c in flowLayoutPanel2.Controls.OfType<ActivityControl>() select c).ToList())
                {
                    currentActivity.NewActivity(targetTask, true);
                }
            }

            // displayFirst is false, so the view moves to the last key in the date index.
            UpdateForLocation(locationRow, false);

        }

        #endregion

        /// <summary>
        /// Scopes an option to this form type and the open EDD. For example, an EDD named "Site"
        /// gives "ActivityForm|Site|activity_form". This needs _edgeFormat to be set.
        /// </summary>
        private string GetFullValueName(string valueName)
        {
            return string.Format("{0}|{1}|{2}", this.GetType().Name, _edgeFormat.Edd.Name, valueName);
        }

        /// <summary>
        /// Pushes a typed measured-by value into every section control. The Updating guard skips
        /// header fills made from code and stops the call from running again while it is still
        /// pushing.
        /// </summary>
        private void MeasuredByProxyControlTextChanged(object sender, EventArgs e)
        {
            if (!Updating && _locationRow != null)
            {
                Updating = true;
                if (_locationRow != null)
                {
                    List<ActivityControl> sampleControls = (from c in flowLayoutPanel2.Controls.OfType<ActivityControl>() select c).ToList();
                    foreach (ActivityControl control in sampleControls)
                    {
                        if (sender is UltraComboEditor)
                        {
                            (sender as Control).BackColor = System.Drawing.Color.White;
                            control.UpdateMeasuredBy((sender as UltraComboEditor).Text);
                        }
                    }
                }
                Updating = false;
            }
        }

        /// <summary>
        /// Pushes the header's date to every section through UpdateTime, with null as the second
        /// argument; it uses the same Updating guard as the measured-by handler.
        /// </summary>
        private void MeasuredDateProxyControlValueChanged(object sender, EventArgs e)
        {
            if (!Updating && _locationRow != null)
            {
                Updating = true;
                if (_locationRow != null)
                {
                    List<ActivityControl> sampleControls = (from c in flowLayoutPanel2.Controls.OfType<ActivityControl>() select c).ToList();
                    foreach (ActivityControl control in sampleControls)
                    {
                        if (sender is UltraDateTimeEditor)
                        {
                            control.UpdateTime((sender as UltraDateTimeEditor).DateTime, null);
                        }
                    }
                }
                Updating = false;
            }
        }
    }
}
