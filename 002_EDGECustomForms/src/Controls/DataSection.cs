/*
 * Expandable group box that builds a two-column grid of ProxyControl fields, one per entry in
 * DisplayColumns, each bound to the Edd table named by SectionName. EdgeFormat, SectionName,
 * DisplayColumns and any NoRowEventHandler must be set before SetupControl, which records the
 * ProxyControls already present, lays out the new ones below them and attaches the format and
 * handler. UpdateForLocation filters that table by the location's sys_loc_code and stores the row.
 * It then either shows the matches or resets and disables every field. CreateNewRecord relies on
 * that stored row, so UpdateForLocation must run first.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using SyreRa.EDGE;
using SyreRa.EDGE.Forms;
using Infragistics.Win;
using Infragistics.Win.Misc;

namespace EDGE.CustomForms.Controls
{
    public class DataSection : UltraExpandableGroupBox
    {
        #region Constants

        private const string TASK_CODE = "TASK_CODE";
        private const string SYS_LOC_CODE = "sys_loc_code";
        /// <summary>
        /// Defined-length thresholds: above 50 a field spans both columns, above 100 it also gets a
        /// second line.
        /// </summary>
        private const int DOUBLE_WIDTH_BOX = 50;
        private const int DOUBLE_HEIGHT_BOX = 100;
        private const int WIDTH_SPACING = 12;

        #endregion Constants

        private IContainer components;
        private System.Data.DataRow _locationRow;
        
        private UltraExpandableGroupBoxPanel ultraExpandableGroupBoxPanel1;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            this.ultraExpandableGroupBoxPanel1 = new Infragistics.Win.Misc.UltraExpandableGroupBoxPanel();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // ultraExpandableGroupBoxPanel1
            // 
            this.ultraExpandableGroupBoxPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ultraExpandableGroupBoxPanel1.Location = new System.Drawing.Point(3, 17);
            this.ultraExpandableGroupBoxPanel1.Name = "ultraExpandableGroupBoxPanel1";
            this.ultraExpandableGroupBoxPanel1.Size = new System.Drawing.Size(425, 277);
            this.ultraExpandableGroupBoxPanel1.TabIndex = 0;
            // 
            // DataSection
            // 
            appearance1.FontData.BoldAsString = "True";
            this.Appearance = appearance1;
            this.Controls.Add(this.ultraExpandableGroupBoxPanel1);
            this.ExpandedSize = new System.Drawing.Size(431, 297);
            this.Size = new System.Drawing.Size(431, 297);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Vertical pitch between layout rows, 28 by default; it drives every height and row offset
        /// below.
        /// </summary>
        public int VerticleControlSpacing { get; set; }
        public string SectionName { get; set; }
        public string SectionTitle
        {
            get { return this.Text; }
            set { this.Text = value; }
        }

        public List<string> DisplayColumns { get; set; }
        public Format EdgeFormat { get; set; }
        public SyreRa.EDGE.IControlRowBinder.NoRowPresentForDataEntryEventHandler NoRowEventHandler { get; set; }

        /// <summary>
        /// ProxyControls present before SetupControl ran; RefreshControl keeps these and removes
        /// only the generated ones.
        /// </summary>
        private List<ProxyControl> _originalControls = new List<ProxyControl>();

        public DataSection()
        {
            VerticleControlSpacing = 28;
            InitializeComponent();
        }

        #region Public - Methods

        public void SetupControl()
        {
            _originalControls = ProxyControl.GetProxyControls(this);
            // Height taken by the original controls at two per row, used as the start offset for
            // generated fields; with 3 originals and spacing 28 it is ((3+1)/2)*28+4 = 60.
            int boxHeight = (((_originalControls.Count + 1) / 2) * VerticleControlSpacing) + 4;
            SetupSection(EdgeFormat, SectionTitle, SectionName, this, boxHeight, DisplayColumns);
            SetupFormat(EdgeFormat, NoRowEventHandler);
        }

        public void RefreshControl()
        {
            int boxHeight = (((_originalControls.Count + 1) / 2) * VerticleControlSpacing) + 4;
            RefreshSection(SectionTitle, SectionName, this, _originalControls, boxHeight, DisplayColumns);
        }

        public void ClearControl()
        {
            // Unhooks the no-row handler with the same test SetupFormat used to hook it, then
            // removes every control from the panel.
            List<ProxyControl> controls = ProxyControl.GetProxyControls(this.Panel);

            foreach (ProxyControl c in controls)
            {
                if (NoRowEventHandler != null && c.ProxySectionName != null)
                {
                    c.NoRowPresent -= NoRowEventHandler;
                }
            }
            this.Panel.Controls.Clear();
        }

        /// <summary>
        /// Remembers the location for CreateNewRecord, even when it is null.
        /// </summary>
        public void UpdateForLocation(DataRow location)
        {
            _locationRow = location;

            if (location != null && !location.IsNull(SYS_LOC_CODE) && !string.IsNullOrEmpty(location[SYS_LOC_CODE].ToString()) &&
               EdgeFormat.Edd.Tables.Contains(SectionName))
            {
                // Single quotes are doubled so a code such as A'1 becomes the filter literal
                // 'A''1' in the DataTable.Select expression.
                DataRow[] rows = EdgeFormat.Edd.Tables[SectionName].Select(string.Format("{0} = '{1}'", SYS_LOC_CODE, location[SYS_LOC_CODE].ToString().Replace("'", "''")));

                // We Found an EDD Record for the selected SMP.
                if (rows.Length > 0)
                {
                    foreach (var c in ProxyControl.GetProxyControls(this))
                    {
                        c.Enabled = true;
                        c.DisplayRows(rows);
                    }
                    return;
                }
            }

            // Reached for a null or empty location, a missing table or no matching rows: fields
            // are cleared and locked.
            foreach (var c in ProxyControl.GetProxyControls(this))
            {
                c.Reset();
                c.Enabled = false;
            }
        }

        /// <summary>
        /// Returns the last row already matching the stored location, or adds and returns a new
        /// one. Returns null when there is no usable location or table, or when the task prompt
        /// yields no task.
        /// </summary>
        public System.Data.DataRow CreateNewRecord(bool onlyIfNoneExist = true)
        {
            DataRow newRow = null;

            if (_locationRow != null && !_locationRow.IsNull(SYS_LOC_CODE) &&
               !string.IsNullOrEmpty(_locationRow[SYS_LOC_CODE].ToString()) &&
               EdgeFormat.Edd.Tables.Contains(SectionName))
            {
                var tables = EdgeFormat.Edd.Tables[SectionName];

                if (tables != null)
                {
                    var rows = tables.Select(string.Format("{0} = '{1}'", SYS_LOC_CODE, _locationRow[SYS_LOC_CODE].ToString().Replace("'", "''")));

                    if (rows.Length == 0)
                    {
                        // The new row is not yet in the table, so filling it below does not touch
                        // the displayed data.
                        newRow = tables.NewRow();

                        if (tables.Columns.Contains(SYS_LOC_CODE))
                        {
                            newRow[SYS_LOC_CODE] = _locationRow[SYS_LOC_CODE].ToString();
                        }

                        if (tables.Columns.Contains(TASK_CODE) && OptionsEdge.GetInstance().EddTaskCodeRequired)
                        {
                            // With no current task the user is asked to pick or create one; if
                            // that prompt returns null, no row is added.
                            if (Main.GetInstance().GetTaskChooser().GetTask() == null)
                            {
                                var tasks = Main.GetInstance().GetTaskChooser().GetTasks();
                                var format = EdgeFormat;

                                if (SyreRa.EDGE.Helpers.TaskHelper.SelectOrCreate(ref format, true, "Please select or create a task first.", true, ref tasks) == null)
                                {
                                    return null;
                                }
                            }

                            newRow[TASK_CODE] = Main.GetInstance().GetTaskChooser().GetTask().TaskCode;
                        }

                        // Any column still empty after the location and task are set is filled
                        // from the configured default for that table and column, when one is
                        // given.
                        foreach (DataColumn dc in newRow.Table.Columns)
                        {
                            if (string.IsNullOrEmpty(newRow[dc].ToString()))
                            {
                                var defaultVal = EdgeFormat.Config.GetColumnDefaultValue(newRow.Table.TableName, dc.ColumnName) as string;
                                if (!string.IsNullOrEmpty(defaultVal))
                                {
                                    newRow[dc] = defaultVal;
                                }
                            }
                        }

                        tables.Rows.Add(newRow);
                        // Runs the lookup again so the fields are enabled and show the row just
                        // added.
                        UpdateForLocation(_locationRow);
                    }
                    else
                    {
                        newRow = rows[rows.Length - 1];
                    }
                }
            }
            return newRow;
        }

        #endregion Public - Methods

        #region Private - Methods

        #region Refresh

        /// <summary>
        /// Drops the generated controls and keeps the originals, unhooking the handler from all of
        /// them. It then lays out and hooks everything again, so the handler stays attached once
        /// per control.
        /// </summary>
        private void RefreshSection(string sectionName, string eddSectionName, UltraExpandableGroupBox groupBox, List<ProxyControl> originalControls, int vertStartPosition, List<string> displayColumns)
        {
            List<ProxyControl> controls = ProxyControl.GetProxyControls(groupBox.Panel);

            foreach (ProxyControl c in controls)
            {
                if (NoRowEventHandler != null && c.ProxySectionName != null)
                {
                    c.NoRowPresent -= NoRowEventHandler;
                }
                if (!originalControls.Contains(c))
                {
                    groupBox.Panel.Controls.Remove(c);
                }
            }
            SetupSection(EdgeFormat, sectionName, eddSectionName, groupBox, vertStartPosition, displayColumns);
            SetupFormat(EdgeFormat, NoRowEventHandler);
        }

        #endregion Refresh

        #region Setup

        private void SetupSection(Format edgeFormat, string sectionName, string eddSectionName, UltraExpandableGroupBox groupBox, int vertStartPosition, List<string> displayColumns)
        {
            // Visibility and enablement both follow whether any columns are listed; DisplayColumns
            // must not be null.
            if (!(groupBox.Visible = groupBox.Enabled = displayColumns.Count > 0))
            {
                // If there is nothing to display, exit immediately.
                return;
            }

            var left = groupBox.Panel.Padding.Left;
            // Column width is half the padded panel width minus the gap; with width 425 and no
            // padding it is (425-12)/2 = 206, and the right column starts at 218.
            var leftWidth = (groupBox.Panel.Width - groupBox.Panel.Padding.Left - groupBox.Panel.Padding.Right - WIDTH_SPACING) / 2;
            var rightLeft = leftWidth + groupBox.Panel.Padding.Left + WIDTH_SPACING;
            // Rows needed at two fields per row, e.g. 5 columns need 3 rows, 84 pixels at spacing
            // 28.
            var boxHeight = (((displayColumns.Count + 1) / 2) * VerticleControlSpacing);

            // With 5 columns and no original controls the start offset is 4, so the height is
            // 36+84+(4-12) = 112; wide and tall fields add to it below.
            groupBox.Height = 36 + boxHeight + (vertStartPosition - WIDTH_SPACING);

            // rowCount counts column slots used, so an even count means the next field starts a
            // new row.
            var xPosition = left;
            var rowCount = 0;

            for (var i = 0; i < displayColumns.Count; i++)
            {
                var control = new ProxyControl();

                // The cast yields null when the column is not an EddColumn, and such a field stays
                // single width and height; the table itself must exist in Edd.
                SyreRa.EDP.EddColumn column = edgeFormat.Edd.Tables[eddSectionName].Columns[displayColumns[i]] as SyreRa.EDP.EddColumn;

                // Date and time columns never widen, whatever their defined length.
                var doubleWidth = column != null && column.DefinedLength > DOUBLE_WIDTH_BOX &&
                                  column.DateTimeType == SyreRa.EDP.EddColumn.DateTimeTypes.none;

                // Any length over 100 is also over 50, so a tall field is always wide as well.
                var doubleHeight = column != null && column.DefinedLength > DOUBLE_HEIGHT_BOX &&
                                   column.DateTimeType == SyreRa.EDP.EddColumn.DateTimeTypes.none;

                if (rowCount > 0)
                {
                    // On to the next row!
                    if (doubleWidth || rowCount % 2 == 0)
                    {
                        xPosition = left;
                        vertStartPosition += VerticleControlSpacing;

                        // if we are a wide box and there is only one on this row, we need to increment the box height.
                        // If we are a wide box and there are an even number on this row, increase the rowCount so that we can start on a new row.
                        if (doubleWidth)
                        {
                            // A wide field at a row start takes both slots: the extra count plus
                            // the increment below leaves rowCount even, so the next field starts a
                            // fresh row. After a lone left field, the wide one moves down a row
                            // the 84-pixel estimate did not include, so the height grows.
                            if (rowCount % 2 == 0)
                            {
                                rowCount += 1;
                            }
                            else
                            {
                                groupBox.Height += VerticleControlSpacing;
                            }
                        }
                    }
                    else
                    {
                        xPosition = rightLeft;
                    }
                }
                control.Location = new System.Drawing.Point(xPosition, vertStartPosition);
                rowCount++;

                if (doubleHeight)
                {
                    // The next row also moves down one pitch so it clears this field's second
                    // line.
                    groupBox.Height += VerticleControlSpacing;
                    // If we are a taller box, add an additional VerticalControlSpacing.
                    vertStartPosition += VerticleControlSpacing;
                }

                int controlWidth = leftWidth;
                int controlHeight = 22;

                if (doubleWidth)
                {
                    // A wide field covers both columns and the gap: 206*2+12 = 424.
                    controlWidth += controlWidth + WIDTH_SPACING;

                    if (doubleHeight)
                    {
                        controlHeight = VerticleControlSpacing + 22;
                        control.ProxyMultiLineTextBox = true;
                    }
                }

                control.Size = new System.Drawing.Size(controlWidth, controlHeight);
                // Named from the section title, passed in as sectionName, plus the index;
                // ProxySectionName below takes the Edd table name.
                control.Name = sectionName + (i);
                control.ProxyControlSpacing = 5;

                // "datetime" is tested first because it also contains "date" and "time".
                if (displayColumns[i].Contains("datetime"))
                {
                    control.ProxyControlType = ProxyControl.ControlType.DateTime;
                }
                else if (displayColumns[i].Contains("date"))
                {
                    control.ProxyControlType = ProxyControl.ControlType.Date;
                }
                else if (displayColumns[i].Contains("time"))
                {
                    control.ProxyControlType = ProxyControl.ControlType.Time;
                }
                else
                {
                    control.ProxyControlType = ProxyControl.ControlType.TextBoxDropDown;
                }

                control.ProxyFixedWidth = 100;
                control.ProxyLayout = ProxyControl.Layout.SideBySide;
                control.ProxySectionField = displayColumns[i];
                control.ProxySectionName = eddSectionName;
                control.ProxySizeMethod = ProxyControl.SizeMethod.FixedMinLabel;
                control.RadioCheckDisplayText = true;
                control.RadioCheckTextAbove = false;
                control.TabIndex = i;
                groupBox.Panel.Controls.Add(control);
            }
        }

        private void SetupFormat(Format edgeFormat, SyreRa.EDGE.IControlRowBinder.NoRowPresentForDataEntryEventHandler NoRowEventHandler)
        {
            // Gives every ProxyControl in the box the section's EdgeFormat, including the
            // originals, and hooks the handler only on fields that carry a section name.
            foreach (var c in ProxyControl.GetProxyControls(this))
            {
                c.EdgeFormat = this.EdgeFormat;
                if (NoRowEventHandler != null && c.ProxySectionName != null)
                {
                    c.NoRowPresent += NoRowEventHandler;
                }
            }
        }

        #endregion Setup

        #endregion Private-Methods
    }
}
