/*
 * Shows and keeps up the grid that edits one table's column format settings, and reacts to edits
 * in that grid. DisplayFormatSection takes a table name, makes sure the table is in
 * _edgeFormat.Config, binds the grid, and sets up columns, drop-downs, sort order and header
 * positions. It then fills the format-file controls from the stored settings and calls
 * SetupForeignFilters. FormatUltraGridAfterCellUpdate handles edits to the lookup, lookupcolumn,
 * includecolumn and default cells. It uses _formatLookup to tell format-file rows from other rows
 * and paints cells blue or red depending on where their values came from.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using SyreRa.EDGE;
using SyreRa.EDGE.Exceptions;
using SyreRa.EDGE.Helpers;
using SyreRa.EDP;
using SyreRa.EDP.DataModel.Foundation;
using SyreRa.EDP.XS.AGS;
using SyreRa.EDP.XS.Serialization;

using SyreRa.EDGE.Data;

using Infragistics.Win;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTree;

using log4net;

using SyreRa.EDAC;

namespace EDGE_Configuration.Forms
{
    public partial class ConfigurationForm : Form, IPluginForm, IEdgeConfigTool
    {
        /// <summary>
        /// Brings the format panel forward and binds _formatUltraGrid to the named table in
        /// _edgeFormat.Config. The DataTable fetched from _eddFormat decides whether the
        /// format-file controls and their value-changed handlers are set up. The method can be
        /// called again for each table shown, so every step resets the controls it uses instead of
        /// adding to them.
        /// </summary>
        void DisplayFormatSection(string tableName)
        {
            // To access the format file section
            ultraPanel1.BringToFront();
            // The panel is enabled on every call; any lock on it comes only from ultraPanel2 and
            // ultraCheckEditor1 further down.
            ultraPanel1.Enabled = true;

            // Populate Global Variables
            _currentTable = tableName;
            // Both fields get the same name here; _lastAccessedTable keeps it once _currentTable
            // is changed elsewhere.
            _lastAccessedTable = tableName;

            // Check whether the current table exists in the data format and
            // if not, add it.
            DataTable tab = _eddFormat.Tables[_currentTable];
            // The table from _eddFormat is handed to Config.AddTable whenever it exists; when it
            // is null, the grid is bound to whatever Config already holds under that name.
            if (tab != null)
            {
                // Passed by ref, so AddTable can replace the local reference that the blob check
                // and the column listing below use.
                _edgeFormat.Config.AddTable(ref tab);
            }

            // Set the data source to that of the current table
            _formatUltraGrid.DataSource = _edgeFormat.Config.Tables[tableName];

            // When Config has no table by that name, the data source is null and all column setup
            // below is skipped. The file controls are still handled after that.
            if (_formatUltraGrid.DataSource != null)
            {
                // The column name identifies the row, so it is locked against edits in the grid.
                _edgeFormat.Config.Tables[tableName].Columns["name"].ReadOnly = true;
                // Added columns come in pairs, and only the first name of each pair is checked, so
                // both are added together. They must exist before the band code below looks them
                // up by key.
                if (!_edgeFormat.Config.Tables[tableName].Columns.Contains(READ_ONLY_DEFAULT))
                {
                    _edgeFormat.Config.Tables[tableName].Columns.Add(READ_ONLY_DEFAULT);
                    _edgeFormat.Config.Tables[tableName].Columns.Add(READ_ONLY_LOOKUP);
                }

                // foreign and related are added with default DataColumn settings, like the other
                // pairs here, and get drop-down lists further down.
                if (!_edgeFormat.Config.Tables[tableName].Columns.Contains("foreign"))
                {
                    _edgeFormat.Config.Tables[tableName].Columns.Add("foreign");
                    _edgeFormat.Config.Tables[tableName].Columns.Add("related");
                }

                if (!_edgeFormat.Config.Tables[tableName].Columns.Contains(FILTER_COLUMN_2))
                {
                    _edgeFormat.Config.Tables[tableName].Columns.Add(FILTER_COLUMN_2);
                    _edgeFormat.Config.Tables[tableName].Columns.Add(FILTER_VALUE_2);
                }

                // filter_operator stands alone, so it is checked and added by itself.
                if (!_edgeFormat.Config.Tables[tableName].Columns.Contains("filter_operator"))
                {
                    _edgeFormat.Config.Tables[tableName].Columns.Add("filter_operator");
                }

                // Lookup column is a drop down
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["lookup"].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList;
                // Every ValueLists key used here must already be in the layout, because the grid
                // looks it up by name.
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["lookup"].ValueList = _formatUltraGrid.DisplayLayout.ValueLists["lookup"];

                _formatUltraGrid.DisplayLayout.Bands[0].Columns["lookupcolumn"].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["lookupcolumn"].ValueList = _formatUltraGrid.DisplayLayout.ValueLists["lookupcolumn"];
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["lookupcolumn"].Header.Caption = "lookup column"; // changes field name

                _formatUltraGrid.DisplayLayout.Bands[0].Columns["filter_column"].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList;
                // filter_column, includecolumn and FILTER_COLUMN_2 share the lookupcolumn value
                // list with lookupcolumn, so refilling that one list changes all four drop-downs.
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["filter_column"].ValueList = _formatUltraGrid.DisplayLayout.ValueLists["lookupcolumn"];
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["filter_column"].Header.Caption = "filter column"; // changes field name

                _formatUltraGrid.DisplayLayout.Bands[0].Columns["filter_value"].Header.Caption = "filter value"; // changes field name

                _formatUltraGrid.DisplayLayout.Bands[0].Columns["includecolumn"].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["includecolumn"].ValueList = _formatUltraGrid.DisplayLayout.ValueLists["lookupcolumn"];
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["includecolumn"].Header.Caption = "include column"; // changes field name

                _formatUltraGrid.DisplayLayout.Bands[0].Columns["foreign"].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["foreign"].ValueList = _formatUltraGrid.DisplayLayout.ValueLists["foreign"];
                // The captions of foreign and related come from constants and not from the column
                // keys.
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["foreign"].Header.Caption = FOREIGN_FILTER;

                _formatUltraGrid.DisplayLayout.Bands[0].Columns["related"].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["related"].ValueList = _formatUltraGrid.DisplayLayout.ValueLists["related"];
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["related"].Header.Caption = RELATED_FILTER;

                _formatUltraGrid.DisplayLayout.Bands[0].Columns["filter_operator"].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["filter_operator"].ValueList = _formatUltraGrid.DisplayLayout.ValueLists["filter_operator"];
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["filter_operator"].Header.Caption = "operator"; // changes field name

                _formatUltraGrid.DisplayLayout.Bands[0].Columns[FILTER_COLUMN_2].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns[FILTER_COLUMN_2].ValueList = _formatUltraGrid.DisplayLayout.ValueLists["lookupcolumn"];
                _formatUltraGrid.DisplayLayout.Bands[0].Columns[FILTER_COLUMN_2].Header.Caption = FILTER_COLUMN_2; // changes field name

                _formatUltraGrid.DisplayLayout.Bands[0].Columns[FILTER_VALUE_2].Header.Caption = FILTER_VALUE_2; // changes field name

                // To refresh the layout
                _formatUltraGrid.DisplayLayout.Bands[0].SortedColumns.Clear(); 
                // The second argument is false, so all three sorts are ascending: rows are ordered
                // by visible, then by order, then by name.
                _formatUltraGrid.DisplayLayout.Bands[0].SortedColumns.Add(_formatUltraGrid.DisplayLayout.Bands[0].Columns["visible"], false);
                _formatUltraGrid.DisplayLayout.Bands[0].SortedColumns.Add(_formatUltraGrid.DisplayLayout.Bands[0].Columns["order"], false);
                _formatUltraGrid.DisplayLayout.Bands[0].SortedColumns.Add(_formatUltraGrid.DisplayLayout.Bands[0].Columns["name"], false);

                _formatUltraGrid.DisplayLayout.Bands[0].Columns["name"].Header.VisiblePosition = 0;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["caption"].Header.VisiblePosition = 1;
                // visible and order are hidden from view but still drive the sort set just above.
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["visible"].Header.VisiblePosition = 2; _formatUltraGrid.DisplayLayout.Bands[0].Columns["visible"].Hidden = true;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["order"].Header.VisiblePosition = 3; _formatUltraGrid.DisplayLayout.Bands[0].Columns["order"].Hidden = true;
                // Positions 0 to 16 set the left-to-right order of the columns, whatever their
                // order in the DataTable.
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["default"].Header.VisiblePosition = 4;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["lookup"].Header.VisiblePosition = 5;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["lookupcolumn"].Header.VisiblePosition = 6;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["includecolumn"].Header.VisiblePosition = 7;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["filter_column"].Header.VisiblePosition = 8;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["filter_value"].Header.VisiblePosition = 9;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["filter_operator"].Header.VisiblePosition = 10;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns[FILTER_COLUMN_2].Header.VisiblePosition = 11;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns[FILTER_VALUE_2].Header.VisiblePosition = 12;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns[READ_ONLY_DEFAULT].Header.VisiblePosition = 13;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns[READ_ONLY_LOOKUP].Header.VisiblePosition = 14;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["foreign"].Header.VisiblePosition = 15;
                _formatUltraGrid.DisplayLayout.Bands[0].Columns["related"].Header.VisiblePosition = 16;

                // Column widths are recalculated after captions and positions change, leaving
                // hidden columns out.
                _formatUltraGrid.DisplayLayout.Bands[0].PerformAutoResizeColumns(false, PerformAutoSizeType.None);
            }

            // Check blobs
            IFormatInfoFile fileInfo = _edgeFormat.FormatInfo as IFormatInfoFile;
            // The file controls are enabled only when FormatInfo is an IFormatInfoFile, the table
            // exists, and the table name differs from GetTableFile().
            if (fileInfo != null && tab != null && tab.TableName != fileInfo.GetTableFile()) // There is a file stored
            {
                // The as cast gives SetupFormatSection null when the table is not an EddTable.
                SetupFormatSection(tab as EddTable);
                ultraPanel2.Enabled = ultraCheckEditor1.Enabled = true;
            }
            else
            {
                ultraPanel2.Enabled = ultraCheckEditor1.Enabled = false;
            }

            // Everything below needs the DataTable from _eddFormat, so a missing table leaves the
            // combo items and handlers as the last call left them.
            if (tab != null)
            {
                // Iterate and put the column names into the format definition file
                // Remove everything from the menu
                ultraComboEditor4.Items.Clear();
                // Both combos are emptied before refilling so that columns from the table shown
                // before do not stay listed.
                ultraComboEditor1.Items.Clear();

                // List out every column and add to menu list
                foreach (DataColumn c in tab.Columns)
                {
                    // Each entry uses the column name as both its data value and its display text.
                    ultraComboEditor4.Items.Add(c.ColumnName, c.ColumnName);
                    ultraComboEditor1.Items.Add(c.ColumnName, c.ColumnName);
                }

                // A table with no columns turns the file controls off again, even when the blob
                // check above turned them on.
                if (ultraComboEditor4.Items.Count == 0)
                {
                    ultraPanel2.Enabled = ultraCheckEditor1.Enabled = false;
                }
                else
                {
                    // The handlers are removed first so that filling the fields raises no
                    // FormatFileValueChanged. Removing a handler that is not subscribed does
                    // nothing, so this is harmless on the first call.
                    ultraComboEditor2.ValueChanged -= new EventHandler(FormatFileValueChanged);
                    ultraComboEditor4.ValueChanged -= new EventHandler(FormatFileValueChanged);
                    ultraComboEditor1.ValueChanged -= new EventHandler(FormatFileValueChanged);
                    ultraTextEditor3.ValueChanged -= new EventHandler(FormatFileValueChanged);
                    ultraOptionSet3.ValueChanged -= new EventHandler(FormatFileValueChanged);
                    // A new ValueList is built on every call, so the file-type choices are
                    // refreshed from DOC_TYPE_ENUM each time a table is shown.
                    ValueList file_type_options = new ValueList();
                    // Obtaining the value list options for the format file type dropdown
                    EdpHelper.PopulateValueListFromEnumeration(ref _edgeFormat, DOC_TYPE_ENUM, ref file_type_options);
                    ultraComboEditor2.ValueList = file_type_options;

                    ultraComboEditor4.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending;
                    ultraComboEditor1.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending;
                    ultraComboEditor2.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending;

                    // The assignment inside the condition sets the check box from the stored
                    // enabled flag and tests that same value, so the box and the branch taken
                    // always agree.
                    if (ultraCheckEditor1.Checked = _edgeFormat.Config.GetFormatFileEnabled(tab.TableName))
                    {
                        ultraComboEditor2.Text = _edgeFormat.Config.GetFormatFilePlaceType(tab.TableName);
                        ultraComboEditor4.Text = _edgeFormat.Config.GetFormatFilePlaceCode(tab.TableName);
                        ultraComboEditor1.Text = _edgeFormat.Config.GetFormatFilePlaceSubCode(tab.TableName);
                        ultraTextEditor3.Text = _edgeFormat.Config.GetFormatFilePlaceFilter(tab.TableName);
                        // Items[0] stands for a true monitor setting and Items[1] for false, so
                        // the option set must hold at least two items.
                        ultraOptionSet3.CheckedItem = _edgeFormat.Config.GetFormatFileMonitor(tab.TableName) ? ultraOptionSet3.Items[0] : ultraOptionSet3.Items[1];
                        ultraPanel2.Enabled = true;
                    }
                    else
                    {
                        // With the format file off, the fields are blanked and the option set goes
                        // back to its second item, the same item a false monitor setting picks.
                        ultraComboEditor2.Text = ultraComboEditor4.Text = ultraComboEditor1.Text = ultraTextEditor3.Text = string.Empty;
                        ultraOptionSet3.CheckedItem = ultraOptionSet3.Items[1];
                        ultraPanel2.Enabled = false;
                    }
                    // These handlers are attached only after the fields are filled above, so
                    // filling them raises no FormatFileValueChanged. Each control keeps a single
                    // subscription.
                    ultraComboEditor2.ValueChanged += new EventHandler(FormatFileValueChanged);
                    ultraComboEditor4.ValueChanged += new EventHandler(FormatFileValueChanged);
                    ultraComboEditor1.ValueChanged += new EventHandler(FormatFileValueChanged);
                    ultraTextEditor3.ValueChanged += new EventHandler(FormatFileValueChanged);
                    ultraOptionSet3.ValueChanged += new EventHandler(FormatFileValueChanged);
                }
                // Runs whenever the table exists, including when it has no columns.
                SetupForeignFilters();
            }
        }

        /// <summary>
        /// Handles a finished cell edit in the format grid. Lookup-type edits and default edits
        /// follow separate paths. A row found in _formatLookup is a format-file row whose Tag may
        /// hold its EddColumn; values refilled from that EddColumn are painted blue, and values the
        /// user changed are painted red. The Lookup and DefaultValue flags in _formatLookup
        /// remember that a cell was just reset to its EddColumn value.
        /// </summary>
        void FormatUltraGridAfterCellUpdate(Object sender, CellEventArgs e)
        {
            // The three keys are handled together because the lookup and the columns picked from
            // it go together; a change to one can clear the others.
            if (e.Cell.Column.Key.Equals("lookup") || e.Cell.Column.Key.Equals("lookupcolumn") || e.Cell.Column.Key.Equals("includecolumn"))
            {
                // The grid row is bound to a DataRowView, so edits are written straight to the
                // underlying DataRow.
                DataRow dr = (e.Cell.Row.ListObject as DataRowView).Row;
                if (_formatLookup.Keys.Contains(e.Cell.Row)) // Row is from the format file
                {
                    EddColumn col = e.Cell.Row.Tag as EddColumn;
                    // Picking "(default)" in lookup refills lookup, lookupcolumn and includecolumn
                    // from the row's EddColumn and clears filter_column.
                    if (e.Cell.Column.Key.Equals("lookup") && "(default)".Equals(e.Cell.Value))
                    {
                        if (col != null)
                        {
                            if (col.Lookup != null)
                            {
                                // When the column has a Lookup, its table name, target column and
                                // include columns become the row's values.
                                dr["lookup"] = col.Lookup.Table.TableName;
                                e.Cell.Row.Cells["lookup"].Appearance.ForeColor = Color.Blue;
                                dr["lookupcolumn"] = col.Lookup.TargetColumn;
                                e.Cell.Row.Cells["lookupcolumn"].Appearance.ForeColor = Color.Blue;
                                dr["includecolumn"] = col.Lookup.IncludeColumns;
                                e.Cell.Row.Cells["includecolumn"].Appearance.ForeColor = Color.Blue;
                                dr["filter_column"] = DBNull.Value;
                                e.Cell.Row.Cells["filter_column"].Appearance.ForeColor = Color.Blue;
                            }
                            else
                            {
                                // Without a Lookup, the element's schema type name becomes the
                                // lookup and the dependent cells are cleared.
                                dr["lookup"] = col.Element.SchemaTypeName.Name;
                                e.Cell.Row.Cells["lookup"].Appearance.ForeColor = Color.Blue;
                                dr["lookupcolumn"] = DBNull.Value;
                                e.Cell.Row.Cells["lookupcolumn"].Appearance.ForeColor = Color.Blue;
                                dr["includecolumn"] = DBNull.Value;
                                e.Cell.Row.Cells["includecolumn"].Appearance.ForeColor = Color.Blue;
                                dr["filter_column"] = DBNull.Value;
                                e.Cell.Row.Cells["filter_column"].Appearance.ForeColor = Color.Blue;
                            }
                        }
                        else
                        {
                            // A format-file row whose Tag holds no EddColumn has nothing to fall
                            // back on, so all four cells are cleared.
                            dr["lookup"] = DBNull.Value;
                            dr["lookupcolumn"] = DBNull.Value;
                            dr["includecolumn"] = DBNull.Value;
                            dr["filter_column"] = DBNull.Value;
                        }
                        // The flag marks the row as just reset, so the next non-default lookup
                        // edit paints the cells red.
                        _formatLookup[e.Cell.Row].Lookup = true;
                        return;
                    }
                    // When isEqualRow matches, the row is painted blue again. Only a column
                    // without a Lookup has its values rewritten; with a Lookup, only colors
                    // change.
                    if (isEqualRow(e, dr))
                    {
                        if (col != null)
                        {
                            if (col.Lookup != null)
                            {
                                e.Cell.Row.Cells["lookup"].Appearance.ForeColor = Color.Blue;
                                e.Cell.Row.Cells["lookupcolumn"].Appearance.ForeColor = Color.Blue;
                                e.Cell.Row.Cells["includecolumn"].Appearance.ForeColor = Color.Blue;
                                e.Cell.Row.Cells["filter_column"].Appearance.ForeColor = Color.Blue;
                            }
                            else
                            {
                                dr["lookup"] = col.Element.SchemaTypeName.Name;
                                e.Cell.Row.Cells["lookup"].Appearance.ForeColor = Color.Blue;
                                dr["lookupcolumn"] = DBNull.Value;
                                e.Cell.Row.Cells["lookupcolumn"].Appearance.ForeColor = Color.Blue;
                                dr["includecolumn"] = DBNull.Value;
                                e.Cell.Row.Cells["includecolumn"].Appearance.ForeColor = Color.Blue;
                                dr["filter_column"] = DBNull.Value;
                            }
                        }
                        else
                        {
                            dr["lookup"] = DBNull.Value;
                            dr["lookupcolumn"] = DBNull.Value;
                            dr["includecolumn"] = DBNull.Value;
                            dr["filter_column"] = DBNull.Value;
                        }
                        return;
                    }
                    else if (e.Cell.Column.Key.Equals("lookup"))
                    {
                        // Clearing the lookup, or choosing _blank, clears its dependent cells
                        // without changing their colors.
                        if (e.Cell.Value == null || e.Cell.Value.Equals("_blank"))
                        {
                            dr["lookupcolumn"] = DBNull.Value;
                            dr["includecolumn"] = DBNull.Value;
                            dr["filter_column"] = DBNull.Value;
                        }
                        else
                        {
                            dr["lookupcolumn"] = DBNull.Value;
                            dr["includecolumn"] = DBNull.Value;
                            dr["filter_column"] = DBNull.Value;
                            // A new lookup value makes the dependent cells invalid, so they are
                            // cleared and all four are painted red.
                            e.Cell.Row.Cells["lookup"].Appearance.ForeColor = Color.Red;
                            e.Cell.Row.Cells["lookupcolumn"].Appearance.ForeColor = Color.Red;
                            e.Cell.Row.Cells["includecolumn"].Appearance.ForeColor = Color.Red;
                            e.Cell.Row.Cells["filter_column"].Appearance.ForeColor = Color.Red;

                            // Lookup values that begin with the rt_ prefix are also passed to
                            // formatErrorHandler along with the cell and the row.
                            if (e.Cell.Value.ToString().StartsWith("rt_")) // Checks whether to see if it has been flagged
                            {
                                formatErrorHandler(e, dr);
                            }
                        }
                        // The flag is cleared here so that the red repaint below does not run a
                        // second time for this edit.
                        _formatLookup[e.Cell.Row].Lookup = false;
                    }
                    // Only reached for lookupcolumn or includecolumn edits when the row was last
                    // reset to "(default)". Example: reset lookup, then pick a lookup column, and
                    // all four cells turn red while the flag goes back to false.
                    if (_formatLookup[e.Cell.Row].Lookup)
                    {
                        e.Cell.Row.Cells["lookup"].Appearance.ForeColor = Color.Red;
                        e.Cell.Row.Cells["lookupcolumn"].Appearance.ForeColor = Color.Red;
                        e.Cell.Row.Cells["includecolumn"].Appearance.ForeColor = Color.Red;
                        e.Cell.Row.Cells["filter_column"].Appearance.ForeColor = Color.Red;
                        _formatLookup[e.Cell.Row].Lookup = false;
                    }
                    // Any edit to lookupcolumn paints that cell red. A red background then marks
                    // an earlier error flag, which is the state this block clears.
                    if (e.Cell.Column.Key.Equals("lookupcolumn"))
                    {
                        e.Cell.Row.Cells["lookupcolumn"].Appearance.ForeColor = Color.Red;
                        if (e.Cell.Row.Cells["lookupcolumn"].Appearance.BackColor == Color.Red) // Check whether it was flagged
                        {
                            e.Cell.Row.Cells["lookupcolumn"].Appearance.BackColor = Color.White;

                            // Every ErrorLink for this table that lists the row's name has that
                            // name removed, so the error list stops reporting the row.
                            foreach (ErrorLink em in listErrorTabs)
                            {
                                if (em.tabName.Equals(dr.Table.TableName) && em.rowNames.Contains(e.Cell.Row.Cells["name"].Value.ToString()))
                                {
                                    em.rowNames.Remove(e.Cell.Row.Cells["name"].Value.ToString()); // Removing it out of the list
                                }
                            }
                        }
                        else if (e.Cell.Value.ToString().Equals(string.Empty)) // Flag it
                        {
                            // An empty lookup column is reported through formatErrorHandler.
                            formatErrorHandler(e, dr);
                        }
                    }
                }
                else // Not part of format file, part of EDD
                {
                    // For rows outside the format file there is no EddColumn to fall back on.
                    // "(default)" in any of the three cells clears all four, and colors are left
                    // alone.
                    if ("(default)".Equals(e.Cell.Value))
                    {
                        dr["lookup"] = DBNull.Value;
                        dr["lookupcolumn"] = DBNull.Value;
                        dr["includecolumn"] = DBNull.Value;
                        dr["filter_column"] = DBNull.Value;
                    }
                    else if (e.Cell.Value == null || e.Cell.Value.Equals("_blank"))
                    {
                        dr["lookupcolumn"] = DBNull.Value;
                        dr["includecolumn"] = DBNull.Value;
                        dr["filter_column"] = DBNull.Value;
                    }
                    else if (e.Cell.Column.Key.Equals("lookup"))
                    {
                        dr["lookupcolumn"] = DBNull.Value;
                        dr["includecolumn"] = DBNull.Value;
                        dr["filter_column"] = DBNull.Value;
                    }
                }
            }
            else if (e.Cell.Column.Key.Equals("default"))
            {
                if (_formatLookup.Keys.Contains(e.Cell.Row)) // Row is from the format file
                {
                    // An emptied default counts as a reset: the EddColumn's DefaultValue is put
                    // back in blue, or DBNull when the row has no EddColumn.
                    if (e.Cell.Value == null || e.Cell.Value.ToString().Length == 0)
                    {
                        EddColumn col = e.Cell.Row.Tag as EddColumn;
                        DataRow dr = (e.Cell.Row.ListObject as DataRowView).Row;
                        if (col != null)
                        {
                            dr["default"] = col.DefaultValue;
                            e.Cell.Appearance.ForeColor = Color.Blue;
                        }
                        else
                        {
                            dr["default"] = DBNull.Value;
                        }
                        // The flag lets the next non-empty edit recolor the cell.
                        _formatLookup[e.Cell.Row].DefaultValue = true;
                    }
                    else
                    {
                        // Only the first real value typed after a reset turns the cell red; later
                        // edits keep whatever color it already has.
                        if (_formatLookup[e.Cell.Row].DefaultValue)
                        {
                            e.Cell.Appearance.ForeColor = Color.Red;
                        }
                        _formatLookup[e.Cell.Row].DefaultValue = false;
                    }
                }
            }
        }
    }
}
