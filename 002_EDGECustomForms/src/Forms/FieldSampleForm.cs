/*
 * Lets the user enter field sample data for one selected location, inside a host that calls the
 * ITabForm handlers. When a format opens, the form builds editor controls for each section from
 * per-user column lists and wires up the result grid proxy and the COC controls; when an EDD
 * opens, these are bound to data. Selecting a single location rebuilds the sample drop-down and
 * picks one sample. That sample, its location, its water level and purge row and its COC rows are
 * then pushed into the proxy controls, the result grid and the container list. _locationRow,
 * _sampleRow and _spmRow are the shared state that every update reads. Handler_AfterFormatOpened
 * must run before Handler_AfterEddOpen, because the latter uses the analyte tool manager the
 * former creates.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using SyreRa.Common;
using SyreRa.Common.Forms;
using EDGE.CustomForms.Controls;
using EDGE.CustomForms.Forms;
using EDGE.CustomForms.Helpers;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinToolbars;
using EDGE.CustomForms.Properties;
using SyreRa.EDGE;
using SyreRa.EDGE.Data;
using SyreRa.EDGE.Extra.COC;
using SyreRa.EDGE.Extra.Constants;
using SyreRa.EDGE.Extra.Controls;
using SyreRa.EDGE.Extra.Helpers;
using SyreRa.EDGE.Forms;
using SyreRa.EDGE.Helpers;
using SyreRa.EDGE.Objects;

namespace EDGE.CustomForms.Forms
{
    public partial class FieldSampleForm : Form, ITabForm
    {
        /// <summary>
        /// EDD table names used by this form. Proxy section names and every DataTable.Select in
        /// this class compare against these exact strings.
        /// </summary>
        private const string LOCATION_TABLE = "Location_v1";
        private const string SAMPLE_TABLE = "FieldSample_v1";
        private const string WATER_PURGE_TABLE = "WaterLevel_Purge";
        private const string FIELD_RESULT_TABLE = "FieldResults_v1";
        private const string COC_TABLE = "COC_v1";
        /// <summary>
        /// Keys of the group and individual analyte popup menus, which match the toolbar keys set
        /// in the designer. They are passed to AnalyteMagToolManager together with the comma
        /// delimiter.
        /// </summary>
        private const string KEY_MENU_MAG = "Menu.MAG";
        private const string KEY_MENU_ANL = "Menu.Analyte";
        private const string DELIM_PROP = ",";

        /// <summary>
        /// True while CreateNewFieldSampleRecord adds rows, so Handler_AfterLocationSelected
        /// ignores location events raised in the middle of creation.
        /// </summary>
        private bool _creatingNewLocation;
        /// <summary>
        /// Every proxy control bound to EDD data, both the three designer controls and those
        /// generated by SetupSection. SetupForm and RefreshSection keep it current, and all enable,
        /// reset and display loops walk it.
        /// </summary>
        private List<ProxyControl> _proxyControls = new List<ProxyControl>();
        /// <summary>
        /// The displayed location and sample rows. Each is null when no single location, or no
        /// sample, is selected.
        /// </summary>
        private DataRow _locationRow;
        private DataRow _sampleRow;
        private Format _edgeFormat;
        /// <summary>
        /// Set to false when the format has no sample table.
        /// </summary>
        private bool _setupSuccesfuly = true;
        /// <summary>
        /// Feeds the result grid, with the sample table as master and the field results table as
        /// detail. SetupResult configures it and UpdateResults filters it to one sample.
        /// </summary>
        private DataTableProxyMulti dmProxyResults = new DataTableProxyMulti();
        /// <summary>
        /// Built on the first call to GetUserInputFields and returned as is afterwards.
        /// </summary>
        private List<IUserInputField> dmUserInputFields;
        private AnalyteMagToolManager _analyteMagToolManager;
        /// <summary>
        /// True when the displayed sample is an SPM row. This makes the proxies read-only and
        /// leaves the COC drop-down empty.
        /// </summary>
        private bool _spmRow = false;
        /// <summary>
        /// Records whether the grid last showed SPM result groups. UpdateResults restores the saved
        /// analyte selection only when moving from an SPM sample back to a normal one, or on the
        /// first display.
        /// </summary>
        private bool _hasShownSPM = false;
        /// <summary>
        /// True only while this tab is selected. It gates location updates and the ErrorUpdate
        /// subscriptions.
        /// </summary>
        private bool _tabSelected;
        bool _firstShow = true;

        public FieldSampleForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Nothing needs to happen after the EDD closes.
        /// </summary>
        public void Handler_AfterEddClosed(object sender, EventArgsEdd e)
        {
        }

        /// <summary>
        /// Re-enables the form once an EDD is loaded, then passes the event to the results proxy
        /// and the COC container control.
        /// </summary>
        public void Handler_AfterEddOpen(object sender, EventArgsEdd e)
        {
            Enabled = true;
            //install proxyResults
            dmProxyResults.Handler_AfterEddOpened(sender, e);
            // The result grid hides the group and date columns and shows the unit column.
            dmProxyResults.ShowResultGroup(false);
            dmProxyResults.ShowResultUnit(true);
            dmProxyResults.ShowResultDate(false);

            //install CocProxy
            cocContainerControl1.Initialise(e.Edd, e.Rvf);
            // The container control is initialised with the new EDD first. These flags then hide
            // its print check box and sample id, and let its height follow its grid.
            cocContainerControl1.DisplayPrintCheckbox = false;
            cocContainerControl1.DisplaySysSampleId = false;
            cocContainerControl1.AutoExpandControlHeightToGrid = true;
            // Uses the manager created in Handler_AfterFormatOpened, so the format must be opened
            // before any EDD.
            _analyteMagToolManager.UpdateListOfSelectedAnalytes();
        }
        public void Handler_AfterFormatOpened(object sender, EventArgsFormat e)
        {
            // SetupForm runs first, so the generated sections and the proxy list exist before the
            // results proxy, the analyte menus and the COC controls are wired.
            SetupForm(e.Format);
            //install proxyResults
            dmProxyResults.EddField_FieldParameter = "cas_rn";
            // The analyte key field, cas_rn, is set before the proxy sees the format.
            dmProxyResults.Handler_AfterFormatOpened(sender, e);
            // Builds the group and individual analyte popup menus from the rt_mth_anl_group tables
            // of the format's Rvf. The manager works through dmProxyResults.
            _analyteMagToolManager = new AnalyteMagToolManager("cas_rn", KEY_MENU_MAG, KEY_MENU_ANL, DELIM_PROP, dmProxyResults);
            _analyteMagToolManager.SetupAnalyteMagMenu("rt_mth_anl_group", "rt_mth_anl_group_member", e.Format.Rvf, ultraToolbarsManager1);

            if (e.Format.Config != null)
            {
                // The title comes from the format configuration when there is one; otherwise the
                // designer text stays.
                _titleLabel.Text = e.Format.Config.GetTabCaption(Name);
            }
            SetupCOC();
        }
        public void Handler_AfterLocationFilterChanged(object sender, EventArgsLocationFilter e)
        {
        }
        public void Handler_AfterLocationSelected(object sender, IApplicationComponentLocationChooser locationChooser)
        {
            // Location changes are ignored while the tab is hidden, while a sample is being
            // created, or while the form is disabled.
            if (_tabSelected && !_creatingNewLocation && Enabled)
            {
                UpdateForLocations(locationChooser.GetSelectedLocations());
            }
        }
        /// <summary>
        /// Called for every tab switch, whichever tab is the target.
        /// </summary>
        public void Handler_AfterTabSelected(object sender, ITabForm selectedTab)
        {
            if (selectedTab.Equals(this))
            {
                _tabSelected = true;
                // On selection, the form reloads for the current location choice and starts
                // listening for column edits in the sample, location and water purge tables, so
                // the error status stays current.
                if (Main.GetInstance().GetLocationChooser().GetSelectedLocations() != null && Enabled)
                {
                    UpdateForLocations(Main.GetInstance().GetLocationChooser().GetSelectedLocations());
                }
                _edgeFormat.Edd.Tables[SAMPLE_TABLE].ColumnChanged += ErrorUpdate;
                _edgeFormat.Edd.Tables[LOCATION_TABLE].ColumnChanged += ErrorUpdate;
                _edgeFormat.Edd.Tables[WATER_PURGE_TABLE].ColumnChanged += ErrorUpdate;
                
            }
            else
            {
                // Unsubscribes only when this tab was the selected one, so switching between other
                // tabs leaves the handlers alone. Proxies are disabled while the tab is hidden.
                if (_tabSelected)
                {
                    _tabSelected = false;
                    _edgeFormat.Edd.Tables[SAMPLE_TABLE].ColumnChanged -= ErrorUpdate;
                    _edgeFormat.Edd.Tables[LOCATION_TABLE].ColumnChanged -= ErrorUpdate;
                    _edgeFormat.Edd.Tables[WATER_PURGE_TABLE].ColumnChanged -= ErrorUpdate;
                    EnableProxyControls(false);
                }
            }            
        }
        public void Handler_AfterTaskFilterChanged(object sender, EventArgsTaskFilter e)
        {
        }
        public void Handler_BeforeEddOpen(object sender, EventArgsEdd e)
        {
            // Drops both rows and clears the form before the new EDD loads, so no control keeps a
            // row from the previous EDD.
            dmProxyResults.Handler_BeforeEddOpened(sender, e);
            _sampleRow = null;
            _locationRow = null;
            UpdateForLocation(_locationRow);
        }
        public void Handler_BeforeEddSave(object sender, EventArgsEdd e)
        {
            //Nothing happens before EDD saving.
        }
        #region Events

        /// <summary>
        /// Runs for column changes in the three tables subscribed while the tab is selected.
        /// </summary>
        private void ErrorUpdate(object sender, DataColumnChangeEventArgs e)
        {
            if (_locationRow != null)
            {
                // Recomputes the displayed location's data status in the chooser after any change.
                Main.GetInstance().GetLocationChooser().UpdateDataStatus(_locationRow);
            }

            //if required coc sample id is changes need to update the sample selector
            if (e.Column.ColumnName.ToLower().Equals("sys_sample_code") && _sampleRow != null && _locationRow != null)
            {
                // Reads the edited sample row, so the selector receives the new code right after
                // the change.
                cocSelector1.UpdateSampleCode(_sampleRow["sys_loc_code"].ToString(), _sampleRow["sys_sample_code"].ToString());
            }
        }

        /// <summary>
        /// Copies five weather columns onto sampleRow from another sample at the same location. The
        /// filter excludes the row's own code and takes the last match, so with samples A and B at
        /// the location, a new sample C receives B's values if B comes last in the Select result.
        /// Nothing is copied when the location code is null or no other sample exists there.
        /// </summary>
        private void AddWeather(DataRow sampleRow)
        {
            if (!sampleRow.IsNull("sys_loc_code"))
            {
                var queryRows = _edgeFormat.Edd.Tables[SAMPLE_TABLE].Select(
                    String.Format("sys_loc_code = '{0}' and sys_sample_code <> '{1}'",
                        sampleRow["sys_loc_code"].ToString(), sampleRow["sys_sample_code"].ToString()));
                if (queryRows.Length > 0)
                {
                    sampleRow["air_temp"] = queryRows[queryRows.Length - 1]["air_temp"];
                    sampleRow["wind_direction"] = queryRows[queryRows.Length - 1]["wind_direction"];
                    sampleRow["wind_speed"] = queryRows[queryRows.Length - 1]["wind_speed"];
                    sampleRow["precipitation"] = queryRows[queryRows.Length - 1]["precipitation"];
                    sampleRow["cloud_cover"] = queryRows[queryRows.Length - 1]["cloud_cover"];
                }
            }
        }

        private void UltraToolbarsManagerToolClick(object sender, ToolClickEventArgs e)
        {
            // Tool keys are compared in lower case, so designer keys such as NEW_COC match the
            // case labels.
            switch (e.Tool.Key.ToLower())
            {
                case "max_restore":
                    Main.GetInstance().MaximizeRestore();
                    break;
                case "save":
                    Main.GetInstance().SaveExistingEdd();
                    break;
                case "new":
                    CreateNewFieldSampleRecord();
                    break;
                case "delete":
                    Delete();
                    break;
                case "print":
                    Print();
                    break;
                
                case "water_level_columns":
                    // Each column case follows the same order. It saves the user's column choice,
                    // clears the form with UpdateForLocation(null) so no proxy holds a row,
                    // rebuilds the section's controls, then reloads the selected locations to bind
                    // the new controls.
                    DisplayColumnChooser("WATER_LEVEL", WATER_PURGE_TABLE,false); 
                    UpdateForLocation(null);
                    RefreshSection("WATER_LEVEL",WATER_PURGE_TABLE,_waterLevelDataUltraExpandableGroupBox);
                    UpdateForLocations(Main.GetInstance().GetLocationChooser().GetSelectedLocations());
                    break;

                case "volumne_purge_columns":
                    DisplayColumnChooser("VOLUMNE_PURGE", WATER_PURGE_TABLE, false);
                    UpdateForLocation(null);
                    RefreshSection("VOLUMNE_PURGE", WATER_PURGE_TABLE, _volumnePurgeUltraExpandableGroupBox);
                    UpdateForLocations(Main.GetInstance().GetLocationChooser().GetSelectedLocations());
                    break;
                case "sample_columns":
                    DisplayColumnChooser("SAMPLE", SAMPLE_TABLE,false);
                    UpdateForLocation(null);
                    // The three designer controls for sample code, date and time survive the
                    // rebuild. Generated controls start at y=32, below them.
                    List<ProxyControl> keepSampleControls = new List<ProxyControl>() {proxyControl9, proxyControl8, proxyControl20};
                    RefreshSection("SAMPLE", SAMPLE_TABLE, sampleUltraExpandableGroupBox, keepSampleControls, 32);
                    UpdateForLocations(Main.GetInstance().GetLocationChooser().GetSelectedLocations());
                    break;
                case "location_columns":
                    DisplayColumnChooser("LOCATION", LOCATION_TABLE,true);
                    UpdateForLocation(null);
                    RefreshSection("LOCATION", LOCATION_TABLE, _locationUltraExpandableGroupBox);
                    UpdateForLocations(Main.GetInstance().GetLocationChooser().GetSelectedLocations());
                    break;
                case "climate_conditions":
                    // The climate section picks its columns from this fixed list of sample table
                    // columns instead of from a whole table.
                    var columnsToDisplayOtherSample = new List<string>(){"pressure", "humidity", "cloud_cover", 
                       "precipitation", "wind_speed", "wind_direction", "air_temp", "weather_condition_2"
                    };
                    DisplayColumnChooser("CLIMATE_CONDITIONS",columnsToDisplayOtherSample);
                    UpdateForLocation(null);
                    RefreshSection("CLIMATE_CONDITIONS",SAMPLE_TABLE,ultraExpandableGroupBox4);
                    UpdateForLocations(Main.GetInstance().GetLocationChooser().GetSelectedLocations());
                    break;
         
                case "lock":
                    // Stores the current selection of the individual analyte popup.
                    AnalyteMagToolManager.SaveAnalyte(this, ultraToolbarsManager1.Tools[KEY_MENU_ANL] as PopupMenuTool);
                    break;
                case "new_results":
                    // A result row is added only when a sample is shown. The grid is refiltered
                    // either way.
                    if (_sampleRow != null)
                    {
                        var sampleRowsArray = new List<DataRow>() { _sampleRow };
                        dmProxyResults.AddRows(ref sampleRowsArray, null, "location", true);
                    }
                    UpdateResults(_sampleRow);
                    break;
                case "new_coc":
                    // CreateNewCOC shows its own dialog and refreshes the COC drop-down itself.
                    var rowCoc = CreateNewCOC();
                    break;
                case "currentcocselected":
                    // Refreshes the COC display from the current combo selection.
                    var menuDrop = ultraToolbarsManager1.Tools["currentCocSelected"] as ComboBoxTool;
                    if (menuDrop != null)
                    {
                        UpdateCOCControl(menuDrop.SelectedItem.ToString());
                    }
                    break;
                default:

                    // Sample buttons are keyed SampleID_ followed by the sample code. The
                    // 9-character prefix is cut from the key in its original case, so
                    // SampleID_S-01 displays sample S-01.
                    string valueKeyStarter = "sampleid_".ToLower();
                    if (e.Tool.Key.ToLower().StartsWith(valueKeyStarter))
                    {
                        UpdateFormSamples(e.Tool.Key.Substring(valueKeyStarter.Length));
                    }
                    break;

            }
        }
        /// <summary>
        /// Creates a sample row for the displayed location after several guards. There must be a
        /// location with a non-empty location code, a task where the option requires one, and user
        /// confirmation when a normal sample is already shown. After creation, the form is reloaded
        /// with the new sample.
        /// </summary>
        private void CreateNewFieldSampleRecord()
        {
            if (_locationRow == null)
            {
                MessageBox.Show("Please select or create a location");
                return;
            }

            if (_locationRow.IsNull("sys_loc_code") || String.IsNullOrEmpty(_locationRow["sys_loc_code"].ToString()))
            {
                MessageBox.Show("Location row must have a valid sys_loc_code");
                return;
            }

            // With the task-code option on, a normal sample needs a task. The user must select or
            // create one, and cancelling aborts creation.
            bool TaskCodeOptionRequired = OptionsEdge.GetInstance().EddTaskCodeRequired;
            if (TaskCodeOptionRequired && !_spmRow && Main.GetInstance().GetTaskChooser().GetTask() == null)
            {
                var tasks = Main.GetInstance().GetTaskChooser().GetTasks();
                if (TaskHelper.SelectOrCreate(ref _edgeFormat, true, "Please select or create a task first.", true, ref tasks) == null) return;

            }
            // The user confirms when a normal sample is already displayed. A sample based on an
            // SPM row is created without asking.
            if (_sampleRow != null && !_spmRow)
            {
                if (DialogResult.Yes != MessageBox.Show("Create new sample record?", "New Sample?", MessageBoxButtons.YesNo))
                {
                    return;
                }
            }
            Task currentTask = Main.GetInstance().GetTaskChooser().GetTask();
            // Set during the row additions below, so location events they trigger do not reload
            // the form.
            _creatingNewLocation = true;
            DataRow newSample = null;
            if (_spmRow)
            {
                // On the SPM path, the row is built through SPMHelper from the displayed SPM
                // sample and stamped with the current date and time.
                newSample = SPMHelper.CreateSampleRowFromSPM(_sampleRow, _edgeFormat, dmProxyResults.MappingMasterSpm);
                newSample["sample_date"] = DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToShortTimeString();
            }
            else
            {
                DataTable sampleTable = _edgeFormat.Edd.Tables[SAMPLE_TABLE];
                newSample = sampleTable.NewRow();
                // On the normal path, the new row takes the location key column and, when a task
                // is chosen, its task code. It is added to the table before weather and defaults
                // are filled in.
                newSample[_edgeFormat.FormatInfo.GetLocationColKey()] = _locationRow[_edgeFormat.FormatInfo.GetLocationColKey()];
                if (currentTask != null)
                {
                    newSample["task_code"] = currentTask.TaskCode;
                }
                sampleTable.Rows.Add(newSample);
                _sampleRow = newSample;
            }
            // Weather is copied before defaults, so the defaults fill only columns that are still
            // empty after the copy.
            AddWeather(newSample);
            //set all default values we can get out
            foreach (DataColumn col in newSample.Table.Columns)
            {
                if (String.IsNullOrEmpty(newSample[col].ToString()))
                {
                    // The configured default for this table and column is used only when it is a
                    // non-empty string.
                    string strDefault = _edgeFormat.Config.GetColumnDefaultValue(newSample.Table.TableName, col.ColumnName) as string;
                    if (!String.IsNullOrEmpty(strDefault))
                    {
                        newSample[col] = strDefault;
                    }
                }
            }

            if (newSample != null)
            {
                // Rebuilds the sample menu with the new sample selected.
                UpdateFormSamples(newSample["sys_sample_code"].ToString());
            }

            // Refreshes the location's status in the chooser, then lets location events through
            // again.
            Main.GetInstance().GetLocationChooser().UpdateDataStatus(_locationRow);
            _creatingNewLocation = false;
        }

        /// <summary>
        /// Shows the new-COC dialog. On OK it adds a COC row and selects it in the drop-down; on
        /// cancel it returns null and changes nothing.
        /// </summary>
        private DataRow CreateNewCOC()
        {
            DataRow newCOC = null;
            FormCocNewId form = new FormCocNewId();

            form.Text = "Create new COC";
            form.ShowLabSelector();

            form.ShowDialog(ParentForm);
            if (form.DialogResult == DialogResult.OK)
            {
                newCOC = _edgeFormat.Edd.Tables[COC_TABLE].NewRow();
                // Configured defaults are applied first, then history values, then the dialog's
                // COC id and lab. Later steps win for any column they set.
                FORMAT_INFO.Format.Config.PopulateDefaultValues(ref newCOC);
                ControllerManageCOCs.FillCOCFromHistory(ref newCOC);
                newCOC["chain_of_custody"] = form.CocID;
                newCOC[COC.COLUMN_Lab] = form.LabID;
                _edgeFormat.Edd.Tables[COC_TABLE].Rows.Add(newCOC);
                // Rebuilds the COC drop-down with the new COC selected.
                UpdateCOCMenu(newCOC["chain_of_custody"].ToString());
            }
            return newCOC;
        }

        private void Delete()
        {
        }
        #endregion

        #region Setup the Form
        /// <summary>
        /// Binds the signature control and stores the format, generates the column sections, and
        /// collects all proxy controls. It stops early when the EDD has no sample table.
        /// </summary>
        private void SetupForm(Format format)
        {
            // The signature is saved under the name SAMPLE_SIGNATURE in the system temp folder.
            ucSignature1.RefreshSig();
            ucSignature1.SaveFolder = System.IO.Path.GetTempPath();
            ucSignature1.SignatureName = "SAMPLE_SIGNATURE";
            ucSignature1.EDGEFormat = format;

            _edgeFormat = format;

            // Sections are generated before proxy controls are collected, so the generated
            // controls are included in _proxyControls.
            SetupSections();
            //Check format for required tables.
            if (!format.Edd.Tables.Contains(SAMPLE_TABLE))
            {
                MessageBox.Show("Unable to find required format:FieldSample_v1",
                                       SAMPLE_TABLE);
                _setupSuccesfuly = false;
                return;
            }

            // Collects designer and generated proxies and gives each one the format. Proxies for
            // the COC and water purge sections get a NoRowPresent handler, so their binder can ask
            // this form for a row.
            _proxyControls = ProxyControl.GetProxyControls(this);
            foreach (ProxyControl proxyControl in _proxyControls)
            {
                proxyControl.EdgeFormat = format;
                if (proxyControl.ProxySectionName != null && proxyControl.ProxySectionName.Equals(COC_TABLE))
                {
                    proxyControl.NoRowPresent += NoCocRowPresent;
                }
                else if (proxyControl.ProxySectionName != null && proxyControl.ProxySectionName.Equals(WATER_PURGE_TABLE))
                {
                    proxyControl.NoRowPresent += NoWaterPurgeRowPresent;
                }
            }
        }

        /// <summary>
        /// Keeps the COC selector's sample code in step with the displayed sample row.
        /// </summary>
        private void SurfaceWaterMonitoring_TextChanged(object sender, EventArgs e)
        {
            if(_sampleRow != null && _locationRow != null)
            {
                cocSelector1.UpdateSampleCode(_sampleRow["sys_loc_code"].ToString(), _sampleRow["sys_sample_code"].ToString());
            }
        }

        /// <summary>
        /// Supplies a COC row to a binder that has none, but only while a location and a sample are
        /// shown. The last COC row in the table is used; with an empty table, the user is asked to
        /// create one, and cancelling leaves the binder without a row.
        /// </summary>
        private void NoCocRowPresent(ref IControlRowBinder sender, string value)
        {
            if (_locationRow != null && _sampleRow != null)
            {
                DataRow[] rows = _edgeFormat.Edd.Tables[COC_TABLE].Select();
                //return the last row in the table
                if (rows.Length > 0)
                {
                    sender.PopulateRow(ref rows[rows.Length - 1]);
                }
                else
                {
                    DataRow newCOC = CreateNewCOC();
                    if (newCOC != null)
                    {
                        sender.PopulateRow(ref newCOC);
                    }
                }
            }
        }

        /// <summary>
        /// Supplies a water level and purge row to a binder that has none. It reuses the last row
        /// matching the displayed location and sample code, or adds a new one.
        /// </summary>
        private void NoWaterPurgeRowPresent(ref IControlRowBinder sender, string value)
        {
            if (_locationRow != null && _sampleRow != null)
            {
                var theTable = _edgeFormat.Edd.Tables[WATER_PURGE_TABLE];
                var locationField = _edgeFormat.FormatInfo.GetLocationColKey();
                var locationValue = _locationRow[locationField].ToString();

                DataRow[] rows = _edgeFormat.Edd.Tables[WATER_PURGE_TABLE].Select(
                    String.Format("[{0}] = '{1}' and [{2}] = '{3}'",
                    locationField, locationValue,
                    "sys_sample_code",_sampleRow["sys_sample_code"].ToString()));

                //return the last row in the table
                if (rows.Length > 0)
                {
                    sender.PopulateRow(ref rows[rows.Length - 1]);
                }
                else
                {
                    //create a new row and populate the row
                    var newRow = theTable.NewRow();
                    // The new row is linked to the location and sample and inherits the sample
                    // date.
                    newRow[_edgeFormat.FormatInfo.GetLocationColKey()] = _locationRow[_edgeFormat.FormatInfo.GetLocationColKey()];
                    newRow["sys_sample_code"] = _sampleRow["sys_sample_code"];
                    newRow["sample_date"] = _sampleRow["sample_date"];
                    theTable.Rows.Add(newRow);
                    sender.PopulateRow(ref newRow);
                } 
            }
        }
        #endregion

        #region Updating the Forms Data
        /// <summary>
        /// Shows a location only when exactly one is selected. No selection or several selections,
        /// for example two locations, pass null, which empties the sample menu and disables the
        /// controls.
        /// </summary>
        private void UpdateForLocations(List<DataRow> locations)
        {
            DataRow location = null;
            if (locations != null && locations.Count == 1)
            {
                location = locations[0];
            }
            UpdateForLocation(location);
        }
        /// <summary>
        /// Sets the current location and reloads with its last sample.
        /// </summary>
        private void UpdateForLocation(DataRow location)
        {
            _locationRow = location;
            UpdateFormSamples(null);
        }

        /// <summary>
        /// Rebuilds the sample popup for _locationRow and picks the sample to display:
        /// sampleIdToDisplay, or the last row when it is null. It then routes that sample to the
        /// results, proxies, containers and COC menu. Every location and sample change in this
        /// class ends here.
        /// </summary>
        private void UpdateFormSamples(string sampleIdToDisplay)
        {
            PopupMenuTool menuDrop = ultraToolbarsManager1.Tools["SampleID"] as PopupMenuTool;
            if (menuDrop != null)
            {
                // Each sample button is removed from the manager in reverse order, so the index
                // stays valid while removing. The menu caption is then reset to zero.
                for (int index = menuDrop.Tools.Count; index > 0; index--)
                {
                    ultraToolbarsManager1.Tools.Remove(menuDrop.Tools[index - 1]);
                }
                menuDrop.Tools.Clear();
                menuDrop.SharedProps.Caption = "Sample (0)";
            }

            // Clears the current sample before searching the new location, so a location without
            // samples leaves _sampleRow null.
            _sampleRow = null;
            _spmRow = false;

            Dictionary<DataRow, bool> dicSampleRows = new Dictionary<DataRow, bool>(); // second value is if spm
            if (_locationRow != null)
            {
                string locationColKey = _edgeFormat.FormatInfo.GetLocationColKey();
                string locationValue = _locationRow[locationColKey] as string;
                // Maps each sample row at the location, including SPM rows, to true when it is an
                // SPM row.
                dicSampleRows = SPMHelper.GetSampleAndSPMRows(_edgeFormat, locationColKey, locationValue);
                if (dicSampleRows.Keys.Count > 0)
                {
                    if (sampleIdToDisplay == null)
                    {
                        // Without a requested code, the last key is displayed.
                        sampleIdToDisplay = dicSampleRows.Keys.ElementAt(dicSampleRows.Keys.Count - 1)["sys_sample_code"].ToString();
                    }

                    foreach (DataRow row in dicSampleRows.Keys)
                    {
                        var rowId = row["sys_sample_code"].ToString();
                        // Every other sample gets a menu button tagged with its row, while the
                        // displayed one becomes _sampleRow. The Exists check skips a second button
                        // when two rows share a code.
                        if (!rowId.Equals(sampleIdToDisplay) && !ultraToolbarsManager1.Tools.Exists("SampleID_" + rowId))
                        {
                            ButtonTool boton = new ButtonTool("SampleID_" + rowId);
                            boton.Tag = row;
                            boton.SharedProps.Caption = rowId;
                            if (dicSampleRows[row] == true)
                            {
                                boton.SharedProps.Caption = boton.SharedProps.Caption + " SPM";
                            }
                            ultraToolbarsManager1.Tools.Add(boton);
                            menuDrop.Tools.AddTool("SampleID_" + rowId);

                        }
                        else
                        {
                            _sampleRow = row;
                        }
                    }

                    if (dicSampleRows.Count > 0)
                    {
                        // The count includes the displayed sample: three rows give "Sample (3)"
                        // with two buttons.
                        menuDrop.SharedProps.Caption = "Sample (" + dicSampleRows.Count.ToString() + ")";
                    }
                }
            }

            // An SPM sample shows no containers or results and is bound read-only, with the SPM
            // COC link given null.
            if (_sampleRow != null && dicSampleRows.ContainsKey(_sampleRow) && dicSampleRows[_sampleRow] == true)
            {
                UpdateContainers(null);
                UpdateResults(null);
                UpdateProxyControlsForSpmSample(_sampleRow);
                SPMHelper.LinkSampleToSPMCOC(_edgeFormat, null);
            }
            else
            {
                // A normal sample, or none, gets the result grid, editable proxies and the
                // containers filtered by its code; a missing code counts as none. The signature is
                // enabled only when a sample is shown.
                UpdateResults(_sampleRow);
                UpdateProxyControlsForSample(_sampleRow);

                string sysSampleCode = _sampleRow == null ? null : _sampleRow.IsNull("sys_sample_code") ? null : _sampleRow["sys_sample_code"].ToString();
                UpdateContainers(sysSampleCode);
                SPMHelper.LinkSampleToSPMCOC(_edgeFormat, _sampleRow);
                ucSignature1.Enabled = !(_sampleRow == null);
                ucSignature1.DataRow = _sampleRow;
            }

            // Runs last because it reads the _sampleRow and _spmRow values set above.
            UpdateCOCMenu();
        }


        /// <summary>
        /// Binds each proxy to the row of its section for a normal sample. Proxies whose section
        /// name matches none of the four tables are left untouched. A null sample resets and
        /// disables all proxies.
        /// </summary>
        private void UpdateProxyControlsForSample(DataRow sample)
        {
            if (sample != null)
            {
                string locationColKey = _edgeFormat.FormatInfo.GetLocationColKey();
                string locationValue = _locationRow[locationColKey] as string;
                _spmRow = false;

                DataRow[] sampleRows = new DataRow[] { sample };
                _sampleRow = sampleRows[sampleRows.Length - 1];

                // Water purge rows match on the location key and the sample code. The last match
                // is shown, and with no match the proxy is reset until NoWaterPurgeRowPresent
                // supplies a row.
                DataRow[] waterPurgeRows = _edgeFormat.Edd.Tables[WATER_PURGE_TABLE].Select(
                String.Format("[{0}] = '{1}' and [{2}] = '{3}'",
                locationColKey, locationValue,
                "sys_sample_code", sample["sys_sample_code"].ToString()));

                // COC proxies show the last COC row in the table, whichever sample is displayed.
                var cocRows = _edgeFormat.Edd.Tables[COC_TABLE].Select();

                foreach(ProxyControl pc in _proxyControls)
                {
                    if (pc.ProxySectionName != null && pc.ProxySectionName.Length > 0)
                    {
                        if (pc.ProxySectionName.Equals(SAMPLE_TABLE))
                        {
                            pc.Enabled = true;
                            pc.DisplayRows(sampleRows);
                        }else if (pc.ProxySectionName.Equals(COC_TABLE))
                        {
                            pc.Enabled = true;
                            if (cocRows.Length > 0)
                            {
                                pc.DisplayRows(new DataRow[] {cocRows[cocRows.Length - 1]});
                            }else
                            {
                                pc.Reset();
                            }
                            
                        }else if (pc.ProxySectionName.Equals(LOCATION_TABLE))
                        {
                            pc.Enabled = true;
                            pc.DisplayRows(new DataRow[] { _locationRow });
                        }
                        else if (pc.ProxySectionName.Equals(WATER_PURGE_TABLE))
                        {
                            pc.Enabled = true;
                            if (waterPurgeRows.Length > 0)
                            {
                                pc.DisplayRows(new DataRow[]{waterPurgeRows[waterPurgeRows.Length - 1]});
                            }
                            else
                            {
                                pc.Reset();
                            }
                        }
                    }
                }
            }
            else
            {
                ResetProxyControls();
                EnableProxyControls(false);
            }
        }

        /// <summary>
        /// Binds only the sample code proxies and location proxies for an SPM sample, then disables
        /// every proxy.
        /// </summary>
        private void UpdateProxyControlsForSpmSample(DataRow sample)
        {
            if (sample != null)
            {
                string locationColKey = _edgeFormat.FormatInfo.GetLocationColKey();
                string locationValue = _locationRow[locationColKey] as string;

                DataRow[] sampleRows = new DataRow[] { sample };
                _spmRow = true;

                foreach (ProxyControl pc in _proxyControls)
                {
                    if (pc.ProxySectionName != null && pc.ProxySectionName.Length > 0)
                    {
                        if (pc.ProxySectionName.Equals(SAMPLE_TABLE))
                        {
                            if (pc.ProxySectionField.Equals("sys_sample_code") || pc.ProxySectionField.Equals("sys_sample_code"))
                            {
                                pc.Enabled = true;
                                pc.DisplayRows(sampleRows);
                            }
                        }
                        else if (pc.ProxySectionName.Equals(LOCATION_TABLE))
                        {
                            pc.Enabled = true;
                            pc.DisplayRows(new DataRow[]{_locationRow});
                        }
                    }
                }
                // Disabling after binding leaves the SPM sample visible but not editable.
                EnableProxyControls(false);
            }
            else
            {
                ResetProxyControls();
                EnableProxyControls(false);
            }
        }

        /// <summary>
        /// Filters the result grid to one sample code and chooses between SPM result groups and the
        /// saved analyte selection. A null sample disables the grid.
        /// </summary>
        private void UpdateResults(DataRow sample)
        {
            if (sample != null)
            {
                _resultUltraGrid.Enabled = true;
                List<object> idList = new List<object>() { sample["sys_sample_code"].ToString() };
                // Master rows are narrowed to this sample's code before any group or detail work.
                dmProxyResults.FilterMasterTable_Master("sys_sample_code", ref idList, true);

                // SPM groups are shown only when the proxy holds SPM data and this code is an SPM
                // sample.
                if (dmProxyResults.HasSpmData() && SPMHelper.CheckSPMSampleRow(_edgeFormat.Edd, sample["sys_sample_code"].ToString()))
                {
                    _hasShownSPM = true;
                    List<string> masterSpmGroups = null;
                    dmProxyResults.ShowResultGroups(ref masterSpmGroups);
                }
                else if (_hasShownSPM || _firstShow)
                {
                    _hasShownSPM = false;
                    _firstShow = false;
                    // Restores the saved analyte selection on the first display or after leaving
                    // an SPM sample, not on every sample change.
                    AnalyteMagToolManager.RestoreAnalyte(this, dmProxyResults, _analyteMagToolManager, ultraToolbarsManager1);
                }

                // Detail rows are filtered by the same code list, with SPM detail rows added while
                // SPM groups are shown.
                dmProxyResults.FilterDetailTable_Result(ref idList);
                if (_hasShownSPM)
                {
                    dmProxyResults.FilterDetailTable_Result_SPM(ref idList);
                }
                _analyteMagToolManager.UpdateListOfSelectedAnalytes();
                UpdateGridSize();
            } else
            {
                _resultUltraGrid.Enabled = false;
                // The master filter is changed to the code NO_SAMPLE only when rows are visible.
                if (_resultUltraGrid.Rows.VisibleRowCount > 0)
                {
                    List<object> idList = new List<object>() {"NO_SAMPLE"};
                    dmProxyResults.FilterMasterTable_Master("sys_sample_code", ref idList, true);
                }
            }
        }

        /// <summary>
        /// Limits the container list to one sample code and enables it. An empty or null code gives
        /// an empty filter and disables it, which also stops cocSelector1_COCChanged from
        /// refreshing it.
        /// </summary>
        private void UpdateContainers(string sysSampleCode)
        {
            if (!String.IsNullOrEmpty(sysSampleCode))
            {
                cocContainerControl1.Enabled = true;
                cocContainerControl1.FilterSamples(new List<string>() { sysSampleCode });
            }
            else
            {
                cocContainerControl1.FilterSamples(new List<string>());
                cocContainerControl1.Enabled = false;
            }
        }

        /// <summary>
        /// Refills the COC drop-down from the whole COC table and selects cocToShow, or the last
        /// entry when cocToShow is null.
        /// </summary>
        private void UpdateCOCMenu(string cocToShow = null)
        {
            ComboBoxTool menuDrop = ultraToolbarsManager1.Tools["currentCocSelected"] as ComboBoxTool;
            if (menuDrop != null)
            {
                menuDrop.ValueList.ValueListItems.Clear();
            }
            int indexToShow = -1;
            // Only normal samples get COC choices. Otherwise the list stays empty and the index
            // stays -1, which clears the selection.
            if (_sampleRow != null && !_spmRow)
            {
                var rows = _edgeFormat.Edd.Tables[COC_TABLE].Select();
                foreach (DataRow row in rows)
                {
                    menuDrop.ValueList.ValueListItems.Add(row["chain_of_custody"].ToString());
                    if(cocToShow != null && row["chain_of_custody"].ToString().Equals(cocToShow))
                    {
                        // When several rows share the id, the last one is selected.
                        indexToShow = menuDrop.ValueList.ValueListItems.Count - 1;
                    }
                }

                if (cocToShow == null && menuDrop.ValueList.ValueListItems.Count > 0)
                {
                    // Example: three COC rows and no requested id give index 2.
                    indexToShow = menuDrop.ValueList.ValueListItems.Count - 1;
                }
            }
            // Assigning an unchanged index does not change the value, so the COC controls are
            // refreshed directly in that case.
            if (menuDrop.SelectedIndex == indexToShow)
            {
                string cocNumber = null;
                if (menuDrop.SelectedItem != null)
                {
                    cocNumber = menuDrop.SelectedItem.ToString();
                }
                UpdateCOCControl(cocNumber);
            }
            menuDrop.SelectedIndex = indexToShow;
        }

        private void comboBoxTool_ToolValueChanged(object sender, ToolEventArgs e)
        {
            // Shows the selected COC and points the container control at the same id. Both get
            // null when nothing is selected.
            UpdateCOCControl((((ComboBoxTool)e.Tool).SelectedItem)?.ToString());
            cocContainerControl1.COC_Id = (((ComboBoxTool)e.Tool).SelectedItem)?.ToString();
        }

        /// <summary>
        /// Shows the COC in the selector and its lab code. This happens only for a normal sample
        /// and a COC row with an id; otherwise both are cleared.
        /// </summary>
        private void UpdateCOCControl(DataRow cocRowToShow)
        {
            if (_sampleRow != null && !_spmRow && cocRowToShow != null && !cocRowToShow.IsNull("chain_of_custody"))
            {
                cocSelector1.DisplayData(cocRowToShow["chain_of_custody"].ToString(), _sampleRow["sys_loc_code"].ToString(), _sampleRow["sys_sample_code"].ToString());                
                _labUltraTextEditor.Text = cocRowToShow["lab_code"].ToString();
            }
            else
            {
                cocSelector1.DisplayData(null,null,null);
                _labUltraTextEditor.Text = string.Empty;
            }
        }

        private void UpdateCOCControl(string cocNumberToShow)
        {
            // Looks up the COC by chain_of_custody and takes the last match. A null id or no match
            // passes null, which clears the display.
            DataRow cocRow = null;
            if (cocNumberToShow != null)
            {
                DataRow[] tempRows = _edgeFormat.Edd.Tables[COC_TABLE].Select(
                    String.Format("[{0}] = '{1}'",
                                  "chain_of_custody", cocNumberToShow));
                if (tempRows.Length > 0)
                {
                    cocRow = tempRows[tempRows.Length - 1];
                }
            }
            UpdateCOCControl(cocRow);
        }

        private void EnableProxyControls(bool enabledFlag)
        {
            foreach (ProxyControl proxyControl in _proxyControls)
            {
                proxyControl.Enabled = enabledFlag;
            }
        }

        private void ResetProxyControls()
        {
            foreach (ProxyControl proxyControl in _proxyControls)
            {
                proxyControl.Reset();
            }
        }

        /// <summary>
        /// Starts at -1, so the first UpdateGridSize always sizes the grid.
        /// </summary>
        private int _currentGridRows = -1;

        private void UpdateGridSize()
        {
            // The grid is resized only when its row count changes. It is fitted to its rows and
            // then given 50 extra pixels. Its growth reaches the Field Analysis box through
            // flowLayoutPanel3_SizeChanged.
            if (_resultUltraGrid.Rows.Count != _currentGridRows)
            {
                Helpers.GridSizer.AutoSizeGrid(_resultUltraGrid);
                _resultUltraGrid.Height += 50;

                _currentGridRows = _resultUltraGrid.Rows.Count;
            }
        }

        public void Print()
        {
            // Signature buttons are hidden only while the preview is open. The alert button's
            // visibility is put back afterwards.
            var visible = ultraButton1.Visible;
            ucSignature1.HideButtons(true);
            ultraPrintPreviewDialog1.ShowDialog();
            ucSignature1.HideButtons(false);
            ultraButton1.Visible = visible;
        }

       

        #endregion

        #region IFormTab Methods
        public Form Form { get { return this; } }

        public System.Windows.Forms.ToolTip GetToolTip()
        {
            // No tool tip is provided.
            return null;
        }
        /// <summary>
        /// Collects the row binders of the proxies that have one.
        /// </summary>
        public List<IUserInputField> GetUserInputFields()
        {
            if (dmUserInputFields == null)
            {
                dmUserInputFields = new List<IUserInputField>();
                foreach (ProxyControl p in _proxyControls)
                {
                    if (p.ProxyControlRowBinder != null)
                    {
                        dmUserInputFields.Add(p.ProxyControlRowBinder);
                    }
                }
            }
            return dmUserInputFields;
        }
        #endregion

        private void FieldSampleForm_Load(object sender, EventArgs e)
        {
            // The results proxy is configured when the form loads.
            SetupResult();
        }

        /// <summary>
        /// Fixes the results proxy's tables, column mappings, copy columns and sort order, then
        /// binds it to _resultUltraGrid.
        /// </summary>
        private void SetupResult()
        {
            dmProxyResults.PersistColumnOrder = true;
            dmProxyResults.ShowColumnsSPM = false;

            dmProxyResults.TableNameMaster = SAMPLE_TABLE;
            dmProxyResults.TableNameDetail = FIELD_RESULT_TABLE;
            
            dmProxyResults.TableNameCalibration = "Equip_Calibration";
            dmProxyResults.TableNameEquipment = "Equipment_v1";

            dmProxyResults.TableSpm = DataTableProxyMulti.SpmTables.SampleSpmAll;

            // The sample code mapping is added first. The mappings below link further sample
            // columns to result columns.
            dmProxyResults.AddMappingMaster("sys_sample_code", "sys_sample_code");

            // Fields taken from the samples and transfered to the results.
            dmProxyResults.AddMappingMaster("sample_name", "sample_name");
            dmProxyResults.AddMappingMaster("sys_loc_code", "sys_loc_code");
            dmProxyResults.AddMappingMaster("matrix_code", "sample_matrix_code");
            dmProxyResults.AddMappingMaster("parent_sample_code", "parent_sample_code");
            dmProxyResults.AddMappingMaster("start_depth", "start_depth");
            dmProxyResults.AddMappingMaster("end_depth", "end_depth");
            dmProxyResults.AddMappingMaster("depth_unit", "depth_unit");
            dmProxyResults.AddMappingMaster("composite_yn", "composite_yn");
            dmProxyResults.AddMappingMaster("sample_class", "sample_class");
            dmProxyResults.AddMappingMaster("sampler", "sampler");
            dmProxyResults.AddMappingMaster("sampling_company_code", "sampling_company_code");
            dmProxyResults.AddMappingMaster("sample_source", "sample_source");
            dmProxyResults.AddMappingMaster("sample_type_code", "sample_type_code");
            dmProxyResults.AddMappingMaster("sample_method", "sampling_method");
            dmProxyResults.AddMappingMaster("scheduled_task_code", "task_code");
            
            // These two columns are copied from master rows into detail rows.
            dmProxyResults.CopyMasterToDetail("sample_matrix_code");
            dmProxyResults.CopyMasterToDetail("field_lab_name_code");

            dmProxyResults.ShowAllMasterColum = false;
            dmProxyResults.UnitLock = false;

            // The default answer to delete prompts is No.
            dmProxyResults.DefaultDeleteAnswerIsYes = false;
            // Master rows are sorted by sample code, then by result_date.
            dmProxyResults.SortByColumnMaster("sys_sample_code");
            dmProxyResults.SortByColumnMaster("result_date");

            var tempForm = this as Form;
            // AssignUltraGrid takes ref parameters, so the form reference goes through a local.
            dmProxyResults.AssignUltraGrid(ref _resultUltraGrid, ref tempForm);
            dmProxyResults.ShowRowGroup = true;
            dmProxyResults.ShowRowUnit = true;
            dmProxyResults.ShowRowEquipment = true;
        }
        /// <summary>
        /// Prepares the COC selector for the format and hooks the selector and drop-down change
        /// events. It runs once per format open, from Handler_AfterFormatOpened.
        /// </summary>
        private void SetupCOC()
        {
            cocSelector1.SetUp(_edgeFormat);
            cocSelector1.COCChanged += cocSelector1_COCChanged;

            ComboBoxTool theDropDownTool = ultraToolbarsManager1.Tools["currentCocSelected"] as ComboBoxTool;

            theDropDownTool.ToolValueChanged += comboBoxTool_ToolValueChanged;
            DataRow row = null;
            // A typed null selects the DataRow overload, because a bare null would be ambiguous
            // between the two UpdateCOCControl overloads. The call clears the COC display.
            UpdateCOCControl(row);
        }

        private void cocSelector1_COCChanged(object sender, EventArgs e)
        {
            // The container list is refreshed only while enabled, that is, while a sample is
            // displayed.
            if (cocContainerControl1 != null && cocContainerControl1.Enabled)
            {
                cocContainerControl1.RefreshData();
            }
        }

        /// <summary>
        /// Generates controls for the five column-driven sections. Two of them share the water
        /// purge table.
        /// </summary>
        private void SetupSections()
        {
            SetupSection("VOLUMNE_PURGE", WATER_PURGE_TABLE, _volumnePurgeUltraExpandableGroupBox);
            SetupSection("WATER_LEVEL", WATER_PURGE_TABLE, _waterLevelDataUltraExpandableGroupBox);
            SetupSection("LOCATION", LOCATION_TABLE, _locationUltraExpandableGroupBox);
            // The sample section starts at y=32, leaving room for the three designer controls at
            // y=3.
            SetupSection("SAMPLE", SAMPLE_TABLE, sampleUltraExpandableGroupBox, 32);
            SetupSection("CLIMATE_CONDITIONS", SAMPLE_TABLE, ultraExpandableGroupBox4);
        }

        /// <summary>
        /// Rebuilds a section with no controls kept and the default start height.
        /// </summary>
        private void RefreshSection(string sectionName, string eddSectionName, UltraExpandableGroupBox groupBox)
        {
            RefreshSection(sectionName, eddSectionName, groupBox, new List<ProxyControl>(), 12);
        }

        /// <summary>
        /// Removes the section's generated proxies, except those in keepOriginalControl, and
        /// unhooks their NoRowPresent handlers. It then regenerates the section and hooks and
        /// registers every proxy now in the panel.
        /// </summary>
        private void RefreshSection(string sectionName, string eddSectionName, UltraExpandableGroupBox groupBox, List<ProxyControl> keepOriginalControl,
            int vertStartPosition)
        {
            var proxyControlsToRemove = ProxyControl.GetProxyControls(groupBox.Panel);
            foreach (var pc in proxyControlsToRemove)
            {
                if (!keepOriginalControl.Contains(pc))
                {
                    if (pc.ProxySectionName != null)
                    {
                        if (pc.ProxySectionName.Equals(COC_TABLE))
                        {
                            pc.NoRowPresent -= NoCocRowPresent;
                        }
                        else if (pc.ProxySectionName.Equals(WATER_PURGE_TABLE))
                        {
                            pc.NoRowPresent -= NoWaterPurgeRowPresent;
                        }
                    }
                    _proxyControls.Remove(pc);
                    groupBox.Panel.Controls.Remove(pc);
                }
            }
            // Regenerates the section from the column list just saved by the chooser.
            SetupSection(sectionName, eddSectionName, groupBox, vertStartPosition);

            proxyControlsToRemove = ProxyControl.GetProxyControls(groupBox.Panel);
            foreach (var pc in proxyControlsToRemove)
            {
                // New controls need the current format before they can bind rows.
                pc.EdgeFormat = _edgeFormat;
                if (pc.ProxySectionName != null)
                {
                    if (pc.ProxySectionName.Equals(COC_TABLE))
                    {
                        pc.NoRowPresent += NoCocRowPresent;
                    }
                    else if (pc.ProxySectionName.Equals(WATER_PURGE_TABLE))
                    {
                        pc.NoRowPresent += NoWaterPurgeRowPresent;
                    }
                }
                _proxyControls.Add(pc);
            }
        }

        /// <summary>
        /// Generates one proxy control per saved visible column in a two-column grid. A section
        /// with no saved columns is hidden and disabled.
        /// </summary>
        private void SetupSection(string sectionName, string eddSectionName, UltraExpandableGroupBox groupBox, int vertStartPosition = 12)
        {
            var visibleColumns = GetVisableColumns(sectionName.ToUpper());
            groupBox.Visible = groupBox.Enabled = visibleColumns.Count > 0;

            if (visibleColumns.Count == 0)
            {
                return;
            }

            // Height example with 5 columns: rows = (5+1)/2*28 = 84, so Height = 28+8+84+0 = 120.
            // Starting at 32 adds 20 more.
            int rows = (visibleColumns.Count + 1)/2*28;
            groupBox.Height = 28 + 8 + rows + (vertStartPosition-12);

            // Even indexes go to x=12 on a new row 28 pixels lower, and odd indexes go to x=414.
            // With a start of 12, column 2 sits at (12,40) and column 3 at (414,40).
            int horSeperator = 12;
            for (int i = 0; i < visibleColumns.Count; i++)
            {
                if (i > 0)
                {
                    if (i % 2 == 0)
                    {
                        horSeperator = 12;
                        vertStartPosition = vertStartPosition + 28;
                    }
                    else
                    {
                        horSeperator = 414;
                    }
                }
                var proxyControl = new ProxyControl();
                proxyControl.Location = new Point(horSeperator, vertStartPosition);
                // Names are the section name plus the index, for example SAMPLE0.
                proxyControl.Name = sectionName + i;
                proxyControl.ProxyControlSpacing = 5;
                // The control type depends on the column name: date for names containing date,
                // time for names containing time, otherwise a text box with a drop-down.
                if (visibleColumns[i].Contains("date"))
                {
                    proxyControl.ProxyControlType = ProxyControl.ControlType.Date;
                }
                else if (visibleColumns[i].Contains("time"))
                {
                    proxyControl.ProxyControlType = ProxyControl.ControlType.Time;
                }
                else if (visibleColumns[i].Contains("datetime"))
                {
                    proxyControl.ProxyControlType = ProxyControl.ControlType.DateTime;
                }
                else
                {
                    proxyControl.ProxyControlType = ProxyControl.ControlType.TextBoxDropDown;
                }
                proxyControl.ProxyFixedWidth = 100;
                proxyControl.ProxyLayout = ProxyControl.Layout.SideBySide;
                proxyControl.ProxyMultiLineTextBox = false;
                proxyControl.ProxySectionField = visibleColumns[i];
                proxyControl.ProxySectionName = eddSectionName;
                proxyControl.ProxySizeMethod = ProxyControl.SizeMethod.FixedMinLabel;
                proxyControl.RadioCheckDisplayText = true;
                proxyControl.RadioCheckTextAbove = false;
                proxyControl.Size = new Size(380, 22);
                // Tab order follows the column order.
                proxyControl.TabIndex = i;
                groupBox.Panel.Controls.Add(proxyControl);
            }
        }

        /// <summary>
        /// Shows the chooser for a fixed candidate column list and saves the result under key.
        /// </summary>
        private void DisplayColumnChooser(string key, List<string> columnsToDisplay)
        {
            var ultraGrid = CreateColumnGrid(key,columnsToDisplay);
            var columnChooser = ColumnChooserHelper.GetColumnChooser(ref ultraGrid);
            columnChooser.ShowDialog();
            SaveColumnGrid(key);
        }

        /// <summary>
        /// Offers every column of the EDD table. Location and sample code columns are left out
        /// unless showLocSampCode is true, which only the location section passes.
        /// </summary>
        private void DisplayColumnChooser(string key, string eddTableName, bool showLocSampCode)
        {
            var columnsToDisplay = new List<string>();
            if (_edgeFormat.Edd.Tables.Contains(eddTableName))
            {
                foreach (DataColumn column in _edgeFormat.Edd.Tables[eddTableName].Columns)
                {
                    if (showLocSampCode ||  (!column.ColumnName.Equals("sys_loc_code") && !column.ColumnName.Equals("sys_sample_code")))
                    {
                        columnsToDisplay.Add(column.ColumnName);
                    }
                }
            }
            var ultraGrid = CreateColumnGrid(key, columnsToDisplay);
            var columnChooser = ColumnChooserHelper.GetColumnChooser(ref ultraGrid);
            columnChooser.ShowDialog();
            SaveColumnGrid(key);
        }

        /// <summary>
        /// Builds the per-user option name from the form type name, the EDD name and the key, for
        /// example FieldSampleForm|&lt;EDD name&gt;|SAMPLE.
        /// </summary>
        private string GetFullValueName(string valueName)
        {
            return string.Format("{0}|{1}|{2}", GetType().Name, _edgeFormat.Edd.Name, valueName);
        }

        /// <summary>
        /// Loads the hidden ultraGrid1 with the saved visible columns first, then the remaining
        /// candidates, with only the saved ones shown. The same grid instance is returned and later
        /// read by SaveColumnGrid.
        /// </summary>
        private UltraGrid CreateColumnGrid(string key, List<string> gridColumns)
        {
            DataTable dt = new DataTable(key);
            var columns = GetVisableColumns(key);
            foreach (var c in columns)
            {
                dt.Columns.Add(c);
            }
            foreach (var c in gridColumns)
            {
                if (!dt.Columns.Contains(c))
                {
                    dt.Columns.Add(c);
                }
            }
            ultraGrid1.DataSource = dt;

            ultraGrid1.DataBind();

            // Every column is hidden first, so only the saved selection is left visible.
            foreach (var column in ultraGrid1.DisplayLayout.Bands[0].Columns)
            {
                column.Hidden = true;
            }

            foreach(string visibleColumn in columns)
            {
                ultraGrid1.DisplayLayout.Bands[0].Columns[visibleColumn].Hidden = false;
            }
            return ultraGrid1;
        }

        /// <summary>
        /// Reads the saved value for key, sorts its position-prefixed entries, and strips the
        /// prefixes. For example, "01:wind_speed,00:air_temp" gives air_temp, wind_speed. An empty
        /// value gives an empty list.
        /// </summary>
        private List<string> GetVisableColumns(string key)
        {
            var result = new UserOptions(GetType().Name,CurrentUser.GetCurrentUser());
            var columnString = result.get_GetValue(GetFullValueName(key));

            var columnList = new List<string>();
            if (columnString.Length > 0)
            {
                columnList = columnString.Split(',').ToList();
                columnList.Sort();
                for (int i = 0; i < columnList.Count; i++)
                {
                    var split = columnList[i].Split(':');
                    // Keeps the text after the last colon.
                    columnList[i] = split[split.Length - 1];
                }
            }
            return columnList;
        }

        /// <summary>
        /// Saves the grid's visible columns as position:key entries, which GetVisableColumns splits
        /// on commas.
        /// </summary>
        private void SaveColumnGrid(string key)
        {
            List<string> columnList = new List<string>();
            string strPos = string.Empty;
            foreach (var column in ultraGrid1.DisplayLayout.Bands[0].Columns)
            {
                if (!column.Hidden)
                {
                    strPos = column.Header.VisiblePosition.ToString();
                    // Positions are padded to two digits, so the text sort in GetVisableColumns
                    // matches numeric order. For example, 5 becomes 05 and sorts before 12.
                    if (strPos.Length < 2)
                    {
                        strPos = strPos.Insert(0, "0");
                    }
                    columnList.Add(strPos + ":" + column.Key);
                }
            }
            var result = new UserOptions(GetType().Name, CurrentUser.GetCurrentUser());
            result.SetValue(GetFullValueName(key), columnList.ToCSVString());
        }

        #region ITabPrinter

        /// <summary>
        /// Shows each sample of the location in turn and snapshots the whole form panel. Each image
        /// is tagged as location-samplecode.jpg. The form is left showing the last sample.
        /// </summary>
        public List<System.Drawing.Image> GetImagesToPrint(DataRow locationRow)
        {
            List<System.Drawing.Image> retList = new List<System.Drawing.Image>();
            UpdateForLocation(locationRow);
            string locationValue = locationRow[_edgeFormat.FormatInfo.GetLocationColKey()] as string;
            // Only rows of the sample table are printed; SPM rows are not.
            DataRow[] theSamples = _edgeFormat.Edd.Tables[SAMPLE_TABLE].Select(String.Format("[{0}] = '{1}'", 
                _edgeFormat.FormatInfo.GetLocationColKey(), locationValue));
            foreach (DataRow theSample in theSamples)
            {
                UpdateFormSamples(theSample["sys_sample_code"].ToString());
                retList.Add(EDGEPrintDocument.ReturnImage(flowLayoutPanel1));
                retList[retList.Count - 1].Tag = locationValue + "-" + theSample["sys_sample_code"].ToString() + ".jpg";
            }
            return retList;
        }

        #endregion

        #region ITabAlerts
        /// <summary>
        /// Adds the column error count of each row to countErrors. The alert button is shown with
        /// the total only when errors exist and a location is displayed.
        /// </summary>
        public void EvaluateErrorCounter(List<DataRow> tabRows, ref int countErrors)
        {
            if (tabRows != null && tabRows.Count > 0)
            {
                foreach (var row in tabRows)
                {
                    countErrors += row.GetColumnsInError().Length;
                }
            }

            bool showAlerts = countErrors > 0 && _locationRow != null;
            ultraButton1.Visible = showAlerts;
            if (showAlerts)
            {
                ultraButton1.Text = "Alerts: " + countErrors;
            }
        }

        /// <summary>
        /// Counts sample table rows as SPM and EDD when they are SPM samples, or as ad hoc
        /// otherwise. SampleSPM_v1 rows count as SPM only, and rows of any other table count as ad
        /// hoc.
        /// </summary>
        public void EvaluateRowCounters(List<DataRow> tabRows, ref int countSpm, ref int countSpmEdd, ref int countEddAdHoc)
        {
            if (tabRows != null && tabRows.Count > 0)
            {
                foreach (var row in tabRows)
                {
                    if (row.Table.TableName.Equals(SAMPLE_TABLE))
                    {
                        if (SPMHelper.CheckSPMSampleRow(_edgeFormat.Edd, row["sys_sample_code"].ToString()))
                        {
                            countSpmEdd++;
                            countSpm++;
                        }
                        else
                        {
                            countEddAdHoc++;
                        }

                    }
                    else if (row.Table.TableName.Equals("SampleSPM_v1"))
                    {
                        countSpm++;
                    }
                    else
                    {
                        countEddAdHoc++;
                    }
                }
            }
        }

        /// <summary>
        /// Returns nothing unless a sample is displayed. Otherwise it returns the location, all
        /// sample and SPM rows of that location, and the water purge rows of the displayed location
        /// and sample.
        /// </summary>
        public List<DataRow> GetTabDataRows(List<Task> tasks, DataRow locationRow)
        {
            List<DataRow> retRows = new List<DataRow>();
            if (locationRow != null && _sampleRow != null)
            {
                retRows.Add(locationRow);

                var spmRows = SPMHelper.GetSampleAndSPMRows(_edgeFormat, "sys_loc_code", locationRow["sys_loc_code"].ToString());

                retRows.AddRange(spmRows.Keys);
                DataRow[] waterPurgeRows = _edgeFormat.Edd.Tables[WATER_PURGE_TABLE].Select(
                    String.Format("[{0}] = '{1}' and [{2}] = '{3}'",
                    "sys_loc_code", _locationRow["sys_loc_code"].ToString(),
                    "sys_sample_code", _sampleRow["sys_sample_code"].ToString()));
                retRows.AddRange(waterPurgeRows);
            }

            return retRows;
        }

        #endregion

        private void flowLayoutPanel2_SizeChanged(object sender, EventArgs e)
        {
            // The Lab COC box is 60 pixels taller than its flow panel: a 100-pixel panel gives a
            // height of 160.
            ultraExpandableGroupBox2.Height = 60 + flowLayoutPanel2.Height;
        }

        private void flowLayoutPanel3_SizeChanged(object sender, EventArgs e)
        {
            // The Field Analysis box is 30 pixels taller than its flow panel, which grows with the
            // result grid.
            ultraExpandableGroupBox3.Height = 30 + flowLayoutPanel3.Height;
        }

        private void ultraButton1_Click(object sender, EventArgs e)
        {
            // The alert dialog opens at the cursor with the same rows that GetTabDataRows returns
            // for the displayed location.
            var rows = GetTabDataRows(null, _locationRow);
            AlertErrorManager errorManager = new AlertErrorManager(ref dmProxyResults, rows);
            errorManager.BringToFront();
            errorManager.Location = Cursor.Position;
            errorManager.ShowDialog();
        }
    }
}
