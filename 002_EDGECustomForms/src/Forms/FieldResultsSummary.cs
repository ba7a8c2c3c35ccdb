/*
 * Shows field sample results read-only in a chemistry control, filtered to the samples of the open
 * EDD, with a header row that follows the grid selection. The constructor points the control at
 * the sample and result tables, Handler_AfterFormatOpened stores the format and installs the
 * header, and after an EDD opens or this tab is selected RefreshGrid gathers sample codes, filters
 * the control and updates the header. RefreshGrid reads _edgeFormat, so a format must be opened
 * before those events reach it.
 */
using SyreRa.EDGE.Data;
using SyreRa.EDGE.Forms;
using SyreRa.EDGE.Helpers;
using Infragistics.Win.UltraWinGrid;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using SyreRa.EDGE;

namespace EDGE.CustomForms.Forms
{
    public partial class FieldResultsSummary : Form, ITabForm, ITab, ITabFormHeader
    {
        /// <summary>
        /// Given to the chemistry control as its sample table; RefreshGrid also uses it to find the
        /// sample rows in the EDD.
        /// </summary>
        private const string SAMPLE_TABLE = "FieldSample_v1";
        private const string RESULT_TABLE = "FieldResults_v1";

        /// <summary>
        /// Set in Handler_AfterFormatOpened and read by RefreshGrid for the open EDD's tables.
        /// </summary>
        private Format _edgeFormat;
        
        /// <summary>
        /// The reference to the header control.
        /// </summary>
        private ITabFormHeaderControl _headerControl;

        public FieldResultsSummary()
        {
            InitializeComponent();
            this.ucFieldChemistry1.TableNameSample = SAMPLE_TABLE;
            this.ucFieldChemistry1.TableNameResult = RESULT_TABLE;
            // Both calls go to the same proxy, one per column name, after the table names are set.
            this.ucFieldChemistry1.GetProxy().CopyMasterToDetail("sample_matrix_code");
            this.ucFieldChemistry1.GetProxy().CopyMasterToDetail("field_lab_name_code");

            // The form is view-only; the control is switched to read-only once, here.
            this.ucFieldChemistry1.FormReadOnly(true);
        }

        public void Handler_AfterEddClosed(object sender, EventArgsEdd e)
        {
        }

        public void Handler_AfterEddOpen(object sender, EventArgsEdd e)
        {
            // Re-enables the form, lets the control handle the open, then filters the grid to the
            // new EDD's samples.
            Enabled = true;
            this.ucFieldChemistry1.Handler_AfterEddOpened(sender, e);
            RefreshGrid();
        }

        public void Handler_AfterFormatOpened(object sender, EventArgsFormat e)
        {
            this.ucFieldChemistry1.Handler_AfterFormatOpened(sender, e);
            // A fresh header titled for this form is built on each format open and placed by
            // SetHeaderControl.
            EDGE.CustomForms.Controls.DefaultHeader hc = new EDGE.CustomForms.Controls.DefaultHeader();
            hc.HeaderTitle = "Field Results Summary";
            SetHeaderControl(hc);

            _edgeFormat = e.Format;
        }

        public void Handler_AfterLocationFilterChanged(object sender, EventArgsLocationFilter e)
        {
        }

        public void Handler_AfterLocationSelected(object sender, IApplicationComponentLocationChooser locationChooser)
        {
        }

        public void Handler_AfterTabSelected(object sender, ITabForm selectedTab)
        {
            // Refreshes only when this form is the tab selected, so hidden tabs do no filtering
            // work.
            if (selectedTab.Equals(this))
                RefreshGrid();
        }

        public void Handler_AfterTaskFilterChanged(object sender, EventArgsTaskFilter e)
        {
        }

        public void Handler_BeforeEddOpen(object sender, EventArgsEdd e)
        {
            this.ucFieldChemistry1.Handler_BeforeEddOpened(sender, e);
        }

        public void Handler_BeforeEddSave(object sender, EventArgsEdd e)
        {
        }

        /// <summary>
        /// Method to print the Field data
        /// </summary>
        public void Print()
        {
            // Landscape is set before each preview; the designer points the preview at
            // edgePrintDocument1, which renders tableLayoutPanel1.
            this.edgePrintDocument1.DefaultPageSettings.Landscape = true;
            this.ultraPrintPreviewDialog1.ShowDialog();
        }

        /// <summary>
        /// The form hosting this tab
        /// </summary>
        public Form Form
        {
            get { return this; }
        }

        /// <summary>
        /// Gets the tool tip of this tab; there is none.
        /// </summary>
        /// <returns>null</returns>
        public ToolTip GetToolTip()
        {
            return null;
        }

        /// <summary>
        /// Update the samples to look for using new sample codes.
        /// </summary>
        private void RefreshGrid()
        {
            // The as cast gives null when the table is not an EddTable; then filtering is skipped
            // but the header is still updated.
            SyreRa.EDP.EddTable sample = _edgeFormat.Edd.Tables[SAMPLE_TABLE] as SyreRa.EDP.EddTable;
            if (sample != null)
            {
                List<string> sampleCodes = new List<string>();
                foreach (System.Data.DataRow dr in sample.Rows)
                {
                    // Rows with a null sys_sample_code are skipped: codes A, null, B give the list
                    // [A, B].
                    if (dr.IsNull("sys_sample_code") == false)
                        sampleCodes.Add(dr["sys_sample_code"].ToString());
                }

                this.ucFieldChemistry1.FilterSamples(ref sampleCodes);
            }
            UpdateHeaderControl();
        }

        /// <summary>
        /// Sets the header control
        /// </summary>
        /// <param name="headerControl">the header control to use</param>
        public void SetHeaderControl(ITabFormHeaderControl headerControl)
        {
            if (headerControl != null)
            {
                _headerControl = headerControl;
                // The header goes in row 0 above the chemistry control in row 1; the designer
                // gives row 0 a height of 0, so the next lines size it to the header.
                this.tableLayoutPanel1.Controls.Add((Control)headerControl, 0, 0);

                this.tableLayoutPanel1.RowStyles[0].SizeType = SizeType.Absolute;
                this.tableLayoutPanel1.RowStyles[0].Height = ((Control)headerControl).Height;
                // From here on, each selection change in the grid updates the header through
                // SelectChange.
                this.ucFieldChemistry1.GetChemistryGrid().AfterSelectChange += new AfterSelectChangeEventHandler(SelectChange);
            }
        }

        /// <summary>
        /// Handler for select change event in base grid.
        /// </summary>
        /// <param name="sender">grid control</param>
        /// <param name="e">event arguments</param>
        private void SelectChange(object sender, AfterSelectChangeEventArgs e)
        {
            //update header control.
            if (_headerControl != null)
            {
                // Stays null when nothing is selected, and the header is then updated with a null
                // row.
                System.Data.DataRow eddRow = null;
                SyreRa.EDGE.Data.DataTableProxyMulti proxy = this.ucFieldChemistry1.GetProxy();
                SyreRa.EDGE.Format format = proxy.GetFormat();
                if (proxy != null)
                {
                    UltraGrid cg = this.ucFieldChemistry1.GetChemistryGrid();
                    List<System.Data.DataRow> rows = SyreRa.EDGE.Helpers.UltraGridHelper.GetSelectedRowsData(ref cg);
                    if ((rows != null) && (rows.Count > 0))
                    {
                        System.Data.DataRow row = rows[0];
                        // Only the first selected grid row is used; it is mapped to its EDD master
                        // row for the header.
                        eddRow = proxy.GetEddMasterRow(ref row);
                    }
                }

                this._headerControl.UpdateControl(eddRow, format);
            }
        }


        /// <summary>
        /// Updates the header control
        /// </summary>
        private void UpdateHeaderControl()
        {
            //update header control.
            if (_headerControl != null)
            {
                //get first selected row in grid or last row of the data
                System.Data.DataRow eddRow = null;
                UltraGrid cg = this.ucFieldChemistry1.GetChemistryGrid();
                SyreRa.EDGE.Data.DataTableProxyMulti proxy = this.ucFieldChemistry1.GetProxy();
                List<System.Data.DataRow> rows = SyreRa.EDGE.Helpers.UltraGridHelper.GetSelectedRowsData(ref cg);
                SyreRa.EDGE.Format format = proxy.GetFormat();
                // Prefers the first selected row in the grid.
                if ((rows != null) && (rows.Count > 0))
                {
                    System.Data.DataRow row = rows[0];
                    eddRow = proxy.GetEddMasterRow(ref row);
                }
                else
                {
                    // With no selection, falls back to the proxy's last row: with 5 rows, row
                    // index 4 is used; with 0 rows, eddRow stays null.
                    if (proxy.Rows.Count > 0)
                    {
                        System.Data.DataRow row = proxy.Rows[proxy.Rows.Count - 1];
                        eddRow = proxy.GetEddMasterRow(ref row);
                    }
                }

                this._headerControl.UpdateControl(eddRow, format);
            }
        }

        private void UltraToolbarsManagerToolClick(object sender, Infragistics.Win.UltraWinToolbars.ToolClickEventArgs e)
        {
            // The key is lower-cased before matching, so the designer's "print" tool reaches
            // Print.
            switch (e.Tool.Key.ToLower())
            {
                case "print":
                    Print();
                    break;
                // Any other tool key is ignored.
                default:
                    break;
            }
        }
    }
}
