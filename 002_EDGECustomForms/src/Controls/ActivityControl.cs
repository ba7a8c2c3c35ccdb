/*
 * Builds a collapsible group box with one input control for each member of an activity group, and
 * fills those controls from rows of the LocationParameter_v1 table. The group title and member
 * list come from the Rvf tables in the Format, and the values come from its Edd tables.
 * SetupControl must run first to create the ProxyControls. UpdateForLocation or UpdateDisplayData
 * then store a filter in _currentQuery, and RefreshDisplayData binds each control to one matching
 * row for the current page, while the navigation control pages through rows. NewActivity,
 * UpdateMeasuredBy and UpdateTime add rows to or write into the rows those controls are bound to.
 */
using SyreRa.EDGE;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Schema;
using Infragistics.Win.Misc;
namespace EDGE.CustomForms.Controls
{
    public class ActivityControl : UltraExpandableGroupBox
    {
        /// <summary>
        /// Table and column names used to build DataTable.Select filter strings against the Rvf and
        /// Edd data sets, and to read or write row fields.
        /// </summary>
        private const string TABLE_GROUP = "rt_group";
        private const string TABLE_GROUP_MEMBER = "rt_group_member";
        private const string TABLE_LOC_PAR_TYPE = "rt_location_param_type";
        private const string COLUMN_GROUP_DESC = "group_desc";
        private const string TYPE_ACTIVITY = "spm_activity";
        public const string TABLE_LOC_PAR = "LocationParameter_v1";
        private const string COLUMN_PARAM_VAL = "parameter_value";
        private const string COLUMN_MEM_CODE = "member_code";
        private const string COLUMN_ACTIVITY_TYPE = "activity_type";
        private const string COLUMN_PARAM_CODE = "param_code";
        private const string COLUMN_PARAM_DESC = "param_desc";
        private const string COLUMN_MEASURED_BY = "measured_by";
        private const string COLUMN_MEASUREMENT_DATE = "measurement_date";
        private const string COLUMN_TASK_CODE = "task_code";
        public const string COLUMN_PARAMETER_CODE = "parameter_code";
        private const string COLUMN_REMARK = "remark";

        public const string SYS_LOC_CODE = "sys_loc_code";

        private System.ComponentModel.IContainer components;

        #region Public Properties

        public SyreRa.EDGE.Format EdgeFormat { get; set; }

        public string Activity { get; set; }

        public bool ShowDateTime { get; set; }

        public bool ShowUnit { get; set; }

        public bool ShowRemark { get; set; }

        public bool ShowMeasuredBy { get; set; }

        public int VerticleControlSpacing { get; set; }

        public bool IncludeCodeInTitle { get; set; }

        public int? MinLabelWidth { get; set; }

        /// <summary>
        /// List control type given to members whose remark names an enum type; members without one
        /// stay TextBoxDropDown.
        /// </summary>
        private EDGE.CustomForms.Controls.ProxyControl.ControlType _listControlType = ProxyControl.ControlType.Radio;
        public EDGE.CustomForms.Controls.ProxyControl.ControlType ListControlType
        {
            get { return _listControlType; }
            set { _listControlType = value; }
        }

        public float? FontSize { get; set; }
        #endregion

        #region Private Variables

        /// <summary>
        /// Top-down, auto-sizing container that holds the navigation control first and then one
        /// ProxyControl per activity member.
        /// </summary>
        private FlowLayoutPanel _flowLayout = new FlowLayoutPanel();

        private NavigationControl _navigationControl = new NavigationControl();

        /// <summary>
        /// Last filter passed to UpdateDisplayData, reused by page changes and by NewActivity; an
        /// empty value makes NewActivity create nothing.
        /// </summary>
        private string _currentQuery = string.Empty;

        /// <summary>
        /// Location code stamped on rows created by NewActivity; it stays empty when no location
        /// was given, and then no rows are created.
        /// </summary>
        private string _sysLocCode = string.Empty;
        #endregion

        public ActivityControl()
        {
            VerticleControlSpacing = 28;

            InitializeComponent();
        }

        #region Setup
        /// <summary>
        /// Based on Format, Activity (Group), and Width draw form.
        /// </summary>
        public void SetupControl()
        {
            this.SetupActivity(this.EdgeFormat);
        }

        private static string EscapeFilterValue(string value)
        {
            // Doubles single quotes so the value can sit inside a quoted Select literal, e.g. MW'1
            // becomes MW''1; null yields an empty string.
            return value == null ? string.Empty : value.Replace("'", "''");
        }

        private string CalculateLocationTaskQuery(DataRow location)
        {
            // Returns an empty filter when the row is null, the column is DBNull or its text is
            // empty, e.g. code A1 gives "sys_loc_code = 'A1'".
            string query = string.Empty;

            if (location != null
                && !location.IsNull(SYS_LOC_CODE)
                && !String.IsNullOrEmpty(location[SYS_LOC_CODE].ToString()))
            {
                query = string.Format("{0} = '{1}'", SYS_LOC_CODE, EscapeFilterValue(location[SYS_LOC_CODE].ToString()));
            }

            return query;
        }

        public void UpdateForLocation(DataRow location)
        {
            // A null location clears the stored code and produces an empty filter, which
            // RefreshDisplayData treats as matching every row.
            _sysLocCode = location != null ? location[SYS_LOC_CODE].ToString() : string.Empty;

            this.UpdateDisplayData(CalculateLocationTaskQuery(location));

        }

        public void UpdateForLocation(DataRow location, string dateTimeOfAcitivites)
        {
            _sysLocCode = location != null ? location[SYS_LOC_CODE].ToString() : string.Empty;

            //Get base query from location
            string query = CalculateLocationTaskQuery(location);

            //If we have a date, check if it's empty
            if (!string.IsNullOrEmpty(dateTimeOfAcitivites))
            {
                //Check if the location query has been added to the base.
                string locationQueryCheck = query.Length > 0 ? "and" : string.Empty;

                //Update the query to check for datetime.
                query += string.Format(" {0} {1} = '{2}'", locationQueryCheck, COLUMN_MEASUREMENT_DATE,
                                       EscapeFilterValue(dateTimeOfAcitivites));
            }

            this.UpdateDisplayData(query);
        }

        public void UpdateDisplayData(string queryString, int pageNumber = 1)
        {
            _currentQuery = queryString;

            // Paging restarts at the given page, 1 by default.
            int rowsTotal = this.RefreshDisplayData(queryString, pageNumber);

            // The navigator shows only when some parameter has more than one matching row, and its
            // page count is the largest per-parameter match count.
            _navigationControl.Visible = rowsTotal > 1;

            _navigationControl.PageTotal = rowsTotal;
        }

        public bool NewActivity(string taskCode, bool alwaysCreate = false)
        {
            var isNew = false;

            // Looks for an existing row for each tagged control under the current filter. A new
            // row is added when there is none, or always when alwaysCreate is set, but only if a
            // location code is known. The method returns true if at least one row was added.
            foreach (ProxyControl proxyControl in ProxyControl.GetProxyControls(this))
            {
                if (!string.IsNullOrEmpty(proxyControl.Tag.ToString())
                    && !string.IsNullOrEmpty(_currentQuery))
                {
                    // Filter example: "(sys_loc_code = 'A1') and parameter_code = 'PH'"; the
                    // parentheses keep an "and"/"or" inside _currentQuery grouped.
                    DataRow[] dataRows = EdgeFormat.Edd.Tables[TABLE_LOC_PAR]
                                                       .Select(string.Format("({0}) and {1} = '{2}'",
                                                               _currentQuery,
                                                               COLUMN_PARAMETER_CODE,
                                                               EscapeFilterValue(proxyControl.Tag.ToString())));

                    if (dataRows.Length == 0 || alwaysCreate == true)
                    {
                        if (!string.IsNullOrEmpty(_sysLocCode))
                        {
                            DataRow newRow = EdgeFormat.Edd.Tables[TABLE_LOC_PAR].NewRow();

                            newRow[SYS_LOC_CODE] = _sysLocCode;
                            newRow[COLUMN_PARAMETER_CODE] = proxyControl.Tag.ToString();
                            newRow[COLUMN_TASK_CODE] = taskCode;
                            newRow[COLUMN_ACTIVITY_TYPE] = this.Activity;

                            // The row is added to the shared Edd table before the control binds to
                            // it, so later filters and paging see it.
                            EdgeFormat.Edd.Tables[TABLE_LOC_PAR].Rows.Add(newRow);

                            proxyControl.Enabled = true;

                            proxyControl.DisplayRow(newRow);

                            isNew = true;
                        }

                    }
                }
            }

            return isNew;
        }

        internal void UpdateMeasuredBy(string measuredBy)
        {
            foreach (ProxyControl proxyControl in ProxyControl.GetProxyControls(this))
            {
                // Row the control is currently bound to, or null when nothing is displayed; only
                // rows whose table has measured_by are changed.
                var locParRow = proxyControl.ProxyControlRowBinder.GetRow();

                if (locParRow != null && locParRow.Table.Columns.Contains(COLUMN_MEASURED_BY))
                {
                    locParRow[COLUMN_MEASURED_BY] = measuredBy;
                }
            }
        }

        internal void UpdateTime(DateTime dateTime, DataRow ignoreRow = null)
        {
            foreach (ProxyControl proxyControl in ProxyControl.GetProxyControls(this))
            {
                var locParRow = proxyControl.ProxyControlRowBinder.GetRow();

                // ignoreRow is skipped by reference, so the row that raised the change keeps its
                // own value. The time is stored in DateTime.ToString form, using the current
                // culture.
                if (locParRow != null
                    && locParRow != ignoreRow
                    && locParRow.Table.Columns.Contains(COLUMN_MEASUREMENT_DATE))
                {
                    locParRow[COLUMN_MEASUREMENT_DATE] = dateTime.ToString();
                }
            }
        }

        private void SetupActivity(SyreRa.EDGE.Format edgeFormat)
        {
            // Setup only runs once the group box panel exists. It may run again: previous
            // ProxyControls are removed and disposed, and the navigation control is re-added first
            // so it stays at the top of the top-down flow.
            if (base.Panel != null)
            {
                // Clears contents if already has FlowLayout as child
                var oldProxyControls = _flowLayout.Controls.OfType<ProxyControl>().ToList();
                _flowLayout.Controls.Clear();
                foreach (ProxyControl oldProxyControl in oldProxyControls)
                {
                    oldProxyControl.Dispose();
                }
                _flowLayout.Controls.Add(_navigationControl);

                // Event handlers are attached only when the flow layout is first placed in the
                // panel, so repeated setup does not subscribe them twice.
                if (!Panel.Controls.Contains(_flowLayout))
                {
                    Panel.Controls.Add(_flowLayout);

                    _navigationControl.Visible = false;
                    _navigationControl.PageChange += NavigationControl_PageChange;

                    _flowLayout.SizeChanged += FlowLayout_SizeChanged;
                }

                _flowLayout.FlowDirection = FlowDirection.TopDown;
                _flowLayout.AutoSize = true;
                _flowLayout.AutoSizeMode = AutoSizeMode.GrowAndShrink;

                if (edgeFormat != null && edgeFormat.Rvf != null && edgeFormat.Rvf.Tables.Contains(TABLE_GROUP))
                {
                    // Finds the activity group row by type and code; its group_desc becomes the
                    // title, falling back to the Activity code when that is DBNull. No rows means
                    // no title change and no controls.
                    var activity = edgeFormat.Rvf.Tables[TABLE_GROUP].Select(string.Format("group_type='{0}' and group_code='{1}'", TYPE_ACTIVITY, EscapeFilterValue(Activity)));

                    if (activity.Length > 0)
                    {
                        if (!activity[0].IsNull(COLUMN_GROUP_DESC))
                        {
                            this.Text = activity[0][COLUMN_GROUP_DESC].ToString();
                        }
                        else
                        {
                            this.Text = Activity;
                        }

                        if (edgeFormat.Rvf.Tables.Contains(TABLE_GROUP_MEMBER))
                        {
                            // Members are taken in display_order, so controls appear and tab in
                            // that order.
                            var activityMembers = edgeFormat.Rvf.Tables[TABLE_GROUP_MEMBER].Select(string.Format("group_code='{0}' and member_type='{1}'", EscapeFilterValue(Activity), TYPE_ACTIVITY), "display_order ASC");

                            var locParTypeTable = edgeFormat.Rvf.Tables.Contains(TABLE_LOC_PAR_TYPE) ? edgeFormat.Rvf.Tables[TABLE_LOC_PAR_TYPE] : null;

                            DataRow[] parameterRows = null;

                            // Each control spans the panel width minus its horizontal padding.
                            int clientWidth = Panel.Width - Panel.Padding.Left - Panel.Padding.Right;

                            // Counts only members that produced a control; it gives unique names
                            // like LocationParameter_v10 and the tab order.
                            int index = 0;

                            foreach (DataRow activityMemberRow in activityMembers)
                            {
                                if (!activityMemberRow.IsNull(COLUMN_MEM_CODE))
                                {
                                    var proxyControl = new ProxyControl();

                                    proxyControl.Size = new Size(clientWidth, 22);

                                    if (FontSize != null)
                                        proxyControl.Font = new Font(proxyControl.Font.FontFamily, FontSize.Value);

                                    proxyControl.EdgeFormat = edgeFormat;
                                    proxyControl.Name = TABLE_LOC_PAR + index;
                                    proxyControl.ProxyControlType = EDGE.CustomForms.Controls.ProxyControl.ControlType.TextBoxDropDown;
                                    proxyControl.ToggleButtonLeftToRightFlow = false;
                                    proxyControl.ProxyLayout = EDGE.CustomForms.Controls.ProxyControl.Layout.SideBySide;
                                    proxyControl.ProxySectionField = COLUMN_PARAM_VAL;
                                    proxyControl.ProxySectionName = TABLE_LOC_PAR;
                                    proxyControl.ProxySizeMethod = EDGE.CustomForms.Controls.ProxyControl.SizeMethod.FixedMinLabel;
                                    proxyControl.RadioCheckDisplayText = true;
                                    proxyControl.RadioCheckTextAbove = false;
                                    proxyControl.TabIndex = index;
                                    // The member code stored in Tag is the key matched against
                                    // parameter_code when rows are displayed or created.
                                    proxyControl.Tag = activityMemberRow[COLUMN_MEM_CODE].ToString();
                                    proxyControl.ProxyControlType = EDGE.CustomForms.Controls.ProxyControl.ControlType.TextBoxDropDown;

                                    //Set proxyControl Label
                                    if (locParTypeTable != null
                                        && (parameterRows = locParTypeTable.Select(string.Format("{0} = '{1}'", COLUMN_PARAM_CODE, EscapeFilterValue(activityMemberRow[COLUMN_MEM_CODE].ToString())))).Length > 0)
                                    {
                                        // Label choice, e.g. param_code PH with description
                                        // Acidity gives "PH (Acidity)" when IncludeCodeInTitle is
                                        // set and "Acidity" otherwise. A DBNull description gives
                                        // "PH", and a missing type row gives the member code.
                                        proxyControl.ProxyLabelOverride = parameterRows[0].IsNull(COLUMN_PARAM_DESC)
                                            ? parameterRows[0][COLUMN_PARAM_CODE].ToString()
                                            : IncludeCodeInTitle ? parameterRows[0][COLUMN_PARAM_CODE].ToString() + " (" + parameterRows[0][COLUMN_PARAM_DESC].ToString() + ")"
                                                : parameterRows[0][COLUMN_PARAM_DESC].ToString();
                                    }
                                    else
                                    {
                                        proxyControl.ProxyLabelOverride = activityMemberRow[COLUMN_MEM_CODE].ToString();
                                    }

                                    //Check for enumerator edge_remark
                                    if (!string.IsNullOrEmpty(activityMemberRow[COLUMN_REMARK].ToString()) &&
                                        !activityMemberRow[COLUMN_REMARK].ToString().ToLower().Equals("edge_integer")
                                        && !activityMemberRow[COLUMN_REMARK].ToString().ToLower().Equals("edge_decimal")
                                        && !activityMemberRow[COLUMN_REMARK].ToString().ToLower().Equals("edge_text"))
                                    {
                                        string[] remarkResults = activityMemberRow[COLUMN_REMARK].ToString().Split(new char[] { ',' });

                                        // GetEnumValueList always returns a list, possibly empty,
                                        // so an unmatched enum name still switches the control to
                                        // ListControlType.
                                        List<string> values = GetEnumValueList(edgeFormat, remarkResults[remarkResults.Length - 1]);

                                        if (values != null)
                                        {
                                            proxyControl.ProxyListOverride = values;
                                            proxyControl.ProxyControlType = ListControlType;
                                        }
                                    }

                                    _flowLayout.Controls.Add(proxyControl);

                                    index++;
                                }
                            }
                        }
                    }

                }
            }
        }

        private void FlowLayout_SizeChanged(object sender, EventArgs e)
        {
            // The group box height follows the flow layout height plus a fixed 25 pixels, so the
            // box grows and shrinks with its controls.
            this.Height = _flowLayout.Height + 25;
        }
        #endregion

        #region Display
        private void NavigationControl_PageChange(object sender, NavigationControl.PageChangeEventArgs e)
        {
            // Paging reuses the stored filter and only changes which matching row each control
            // shows; the page total is left as set by UpdateDisplayData.
            this.RefreshDisplayData(_currentQuery, e.PageNumber);
        }

        /// <summary>
        /// Returns Number of rows in total query.
        /// </summary>
        private int RefreshDisplayData(string queryString, int pageNumber)
        {
            // Every control is first reset and disabled, so controls with no matching row end up
            // empty and disabled.
            foreach (ProxyControl proxyControl in ProxyControl.GetProxyControls(_flowLayout))
            {
                proxyControl.Reset();
                proxyControl.Enabled = false;
            }

            int rowsTotalMax = 1;

            if (EdgeFormat.Edd.Tables.Contains(TABLE_LOC_PAR))
            {
                foreach (ProxyControl proxyControl in ProxyControl.GetProxyControls(_flowLayout))
                {
                    if (!string.IsNullOrEmpty(proxyControl.Tag.ToString()))
                    {
                        if (string.IsNullOrEmpty(queryString))
                        {
                            // An empty filter becomes the literal true, so "(true) and
                            // parameter_code = 'PH'" matches all rows for that parameter.
                            queryString = "true";
                        }

                        DataRow[] dataRows = EdgeFormat.Edd.Tables[TABLE_LOC_PAR]
                                                           .Select(string.Format("({0}) and {1} = '{2}'", queryString, COLUMN_PARAMETER_CODE, EscapeFilterValue(proxyControl.Tag.ToString())));

                        if (dataRows.Length > 0)
                        {
                            // Pages are 1-based and clamped per control, e.g. page 5 with 3
                            // matching rows shows dataRows[2], the last one.
                            int row = pageNumber > dataRows.Length ? dataRows.Length : pageNumber;

                            proxyControl.Enabled = true;

                            proxyControl.DisplayRow(dataRows[row - 1]);

                            if (dataRows.Length > rowsTotalMax)
                            {
                                rowsTotalMax = dataRows.Length;
                            }
                        }
                    }
                }
            }

            // Returns at least 1 even when nothing matched.
            return rowsTotalMax;
        }
        #endregion
        #region Utilities
        /// <summary>
        /// Walks the Edd schema includes whose location contains "-enum" (any case) and whose
        /// schema is loaded. Simple types with a restriction whose name matches enumName, ignoring
        /// case, supply their trimmed enumeration facet values in schema order. Several matching
        /// types append to one list, and no match returns an empty list.
        /// </summary>
        private List<string> GetEnumValueList(SyreRa.EDGE.Format edgeFormat, string enumName)
        {
            var enumeratorsList = new List<string>();
            //Get Reference data value list for an enum

            var xmlschemaIncludeAll = edgeFormat.Edd.Schema.Includes.OfType<XmlSchemaInclude>();

            foreach (XmlSchemaInclude includes in xmlschemaIncludeAll)
            {
                if (includes.SchemaLocation.ToLower().Contains(@"-enum") && includes.Schema != null)
                {
                    var simpleTypes = includes.Schema.Items.OfType<XmlSchemaSimpleType>();

                    foreach (XmlSchemaSimpleType schemaSimpleType in simpleTypes)
                    {
                        if (schemaSimpleType.Content is XmlSchemaSimpleTypeRestriction)
                        {
                            string simpleTypeName = schemaSimpleType.Name;

                            if (simpleTypeName.ToLower() == enumName.ToLower())
                            {
                                var enumList = ((XmlSchemaSimpleTypeRestriction)schemaSimpleType.Content).Facets.OfType<XmlSchemaEnumerationFacet>();

                                foreach (XmlSchemaEnumerationFacet xmlSchemaEnumerationFacet in enumList)
                                {
                                    string eTypeName = xmlSchemaEnumerationFacet.GetType().Name;

                                    if (eTypeName.ToLower() == "XmlSchemaEnumerationFacet".ToLower())
                                    {
                                        string value = xmlSchemaEnumerationFacet.Value.Trim();
                                        enumeratorsList.Add(value);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return enumeratorsList;
        }
        #endregion

        #region Windows Form Designer generated code
        protected override void Dispose(bool disposing)
        {
            // The component container is disposed only on explicit disposal, before the base group
            // box releases its own resources.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        /// <summary>
        /// Creates the container released in Dispose; no child controls are built here, because
        /// SetupActivity creates them.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
    }

}
