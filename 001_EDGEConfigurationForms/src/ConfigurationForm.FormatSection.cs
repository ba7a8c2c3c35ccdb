/*
 * Overlays schema-derived defaults (lookup table, enumeration name, required flag, default value)
 * onto the rows of the format grid and keeps per-table format-file settings in the config.
 * SetupFormatSection writes the defaults, records in _formatLookup which values it injected, and
 * hooks AfterCellUpdate; CloseLookupFormatSection unhooks it and blanks those injected values
 * again. SaveFormatSection depends on that pairing: it writes the settings, strips the defaults,
 * accepts and saves the config, then runs setup again so the grid shows the defaults. The same
 * part also fills the grid's drop-down value lists on cell click and shows and edits the
 * enumeration facets of an XML schema simple type.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

using log4net;
using System.Xml.Schema;
using SyreRa.EDP;
using System.Drawing;
using System.Xml;
using System.Linq;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinListView;

namespace EDGE_Configuration.Forms
{
    public partial class ConfigurationForm : Form, SyreRa.EDGE.IPluginForm, SyreRa.EDGE.IEdgeConfigTool
    {
        #region Format Section

        /// <summary>
        /// Records the grid row's "name" under the ErrorLink for dr's table, creating that entry if
        /// no ErrorLink has the table name, and paints the row's lookupcolumn cell red. When the
        /// list is empty the else branch does the same as the not-found path, so the first error
        /// always creates the first entry.
        /// </summary>
        private void formatErrorHandler(Infragistics.Win.UltraWinGrid.CellEventArgs e, DataRow dr)
        {
            // Set as soon as any entry matches the table name, even if the row is already listed,
            // so a table never gets a second ErrorLink.
            bool found = false;
            if (listErrorTabs.Count > 0)
            {
                foreach (ErrorLink l in listErrorTabs)
                {
                    if (l.tabName.Equals(dr.Table.TableName))
                    {
                        found = true;
                        // A row name already listed for this table is left alone and its colour is
                        // not set again; e.g. a second error on row "depth" in table "sample"
                        // changes nothing.
                        if (!l.rowNames.Contains((e.Cell.Row.Cells["name"].Value).ToString()))
                        {
                            l.rowNames.Add((e.Cell.Row.Cells["name"].Value).ToString());
                            e.Cell.Row.Cells["lookupcolumn"].Appearance.BackColor = Color.Red;
                            break;
                        }
                    }
                }

                if (!found)
                {
                    ErrorLink errorLink = new ErrorLink();
                    errorLink.tabName = dr.Table.TableName;
                    errorLink.rowNames.Add((e.Cell.Row.Cells["name"].Value).ToString());
                    listErrorTabs.Add(errorLink);
                    e.Cell.Row.Cells["lookupcolumn"].Appearance.BackColor = Color.Red;
                }
            }
            else
            {
                ErrorLink errorLink = new ErrorLink();
                errorLink.tabName = dr.Table.TableName;
                errorLink.rowNames.Add((e.Cell.Row.Cells["name"].Value).ToString());
                listErrorTabs.Add(errorLink);
                e.Cell.Row.Cells["lookupcolumn"].Appearance.BackColor = Color.Red;
            }
        }

        // This is to see if the row is equal(includes empty values in this check) to the edd
        bool isEqualRow(Infragistics.Win.UltraWinGrid.CellEventArgs e, DataRow dr)
        {
            // Rows are tagged with their EddColumn by SetupFormatSection. The edited column's
            // value comes from the cell and the other two lookup fields come from dr, and all
            // three must match the schema lookup for true. Any other column key, or a column with
            // no Lookup, gives false.
            EddColumn ec = e.Cell.Row.Tag as EddColumn;
            if (e.Cell.Column.Key.Equals("lookup"))
            {
                if(ec.Lookup == null)
                {
                    return false;
                }
                if (ec.Lookup.Table.TableName.Equals(e.Cell.Value) && dr["lookupcolumn"].Equals(ec.Lookup.TargetColumn) && dr["includecolumn"].Equals(ec.Lookup.IncludeColumns))
                {
                    return true;
                }
            }
            else if (e.Cell.Column.Key.Equals("lookupcolumn"))
            {
                if (ec.Lookup == null)
                {
                    return false;
                }
                if (dr["lookup"].Equals(ec.Lookup.Table.TableName) && e.Cell.Value.Equals(ec.Lookup.TargetColumn) && dr["includecolumn"].Equals(ec.Lookup.IncludeColumns))
                {
                    return true;
                }
            }
            else if (e.Cell.Column.Key.Equals("includecolumn"))
            {
                if (ec.Lookup == null)
                {
                    return false;
                }
                if (dr["lookup"].Equals(ec.Lookup.Table.TableName) && dr["lookupcolumn"].Equals(ec.Lookup.TargetColumn) && e.Cell.Value.Equals(ec.Lookup.IncludeColumns))
                {
                    return true;
                }
            }
   
            return false;
        }

        /// <summary>
        /// For each schema column with a matching grid row, a lookup or enumeration gets precedence
        /// over nothing: empty config cells are filled from the schema and coloured blue, while
        /// cells the config already holds are coloured red to show an override. The found flags
        /// stored in _formatLookup are what CloseLookupFormatSection later uses to blank the
        /// injected values.
        /// </summary>
        void SetupFormatSection(EddTable eddTable)
        {
            // Reused for each section below; true means the config cell was empty (DBNull or "")
            // and the value now in it was injected from the schema.
            bool found = false;

            // Setup the lookup info
            _edgeFormat.Config.Tables[_lastAccessedTable].Columns[READ_ONLY_LOOKUP].ReadOnly = false; // This column is getting updated
            // OfType skips any column in the table that is not an EddColumn.
            foreach (EddColumn ec in eddTable.Columns.OfType<EddColumn>())
            {
                // Rows are matched by the displayed text of their "name" cell; schema columns with
                // no matching grid row are skipped entirely.
                UltraGridRow ugr = _formatUltraGrid.Rows.FirstOrDefault(x => x.Cells["name"].Text.Equals(ec.ColumnName));
                if (ugr != null)
                {
                    // isEqualRow reads this Tag to compare edits against the schema lookup.
                    ugr.Tag = ec;
                    DataRow row = (ugr.ListObject as DataRowView).Row;
                    // Setup lookup columns
                    if (ec.Lookup != null)
                    {
                        // A lookup value the config already holds keeps priority, so only an empty
                        // "lookup" cell gets all four lookup fields filled.
                        found = row.IsNull("lookup") || row["lookup"].ToString().Length == 0; // Change the color for the 4 Lookup cells
                        if (found)
                        {
                            // Treat it like a default
                            row[READ_ONLY_LOOKUP] = ec.Lookup.Table.TableName;
                            ugr.Cells[READ_ONLY_LOOKUP].Appearance.ForeColor = Color.Blue;
                            row["lookup"] = ec.Lookup.Table.TableName;
                            ugr.Cells["lookup"].Appearance.ForeColor = Color.Blue;
                            row["lookupcolumn"] = ec.Lookup.TargetColumn;
                            ugr.Cells["lookupcolumn"].Appearance.ForeColor = Color.Blue;
                            row["includecolumn"] = ec.Lookup.IncludeColumns;
                            ugr.Cells["includecolumn"].Appearance.ForeColor = Color.Blue;
                        }
                        else
                        {
                            ugr.Cells["lookup"].Appearance.ForeColor = Color.Red;
                            ugr.Cells["lookupcolumn"].Appearance.ForeColor = Color.Red;
                            ugr.Cells["includecolumn"].Appearance.ForeColor = Color.Red;
                        }
                        // One entry per grid row; the lookup flag and the default-value flag are
                        // set in separate steps, so a row that has both keeps both.
                        if (!_formatLookup.ContainsKey(ugr))
                            _formatLookup.Add(ugr, new DefaultFormatSettings { Lookup = found }); // The second arg is whether the value existed in config or was override
                        else
                            _formatLookup[ugr].Lookup = found;
                    }
                    else if (ec.Enumeration != null) // If lookup doesn't exist then check if the edd column has enumeration info
                    {
                        // Reached only when the column has no Lookup. Only the lookup and
                        // read-only lookup cells get a value here; lookupcolumn and includecolumn
                        // are just coloured.
                        found = row.IsNull("lookup") || row["lookup"].ToString().Length == 0;
                        if (found)
                        {
                            // Treat it like a default
                            row[READ_ONLY_LOOKUP] = ec.Element.SchemaTypeName.Name; // Enumeration name is stored here
                            ugr.Cells[READ_ONLY_LOOKUP].Appearance.ForeColor = Color.Blue;
                            row["lookup"] = ec.Element.SchemaTypeName.Name; // Enumeration name is stored here
                            ugr.Cells["lookup"].Appearance.ForeColor = Color.Blue;
                            ugr.Cells["lookupcolumn"].Appearance.ForeColor = Color.Blue;
                            ugr.Cells["includecolumn"].Appearance.ForeColor = Color.Blue;
                        }
                        else
                        {
                            ugr.Cells["lookup"].Appearance.ForeColor = Color.Red;
                            ugr.Cells["lookupcolumn"].Appearance.ForeColor = Color.Red;
                            ugr.Cells["includecolumn"].Appearance.ForeColor = Color.Red;
                        }
                        if (!_formatLookup.ContainsKey(ugr))
                            _formatLookup.Add(ugr, new DefaultFormatSettings { Lookup = found });
                        else
                            _formatLookup[ugr].Lookup = found;
                    }

                    // Setup the required flag
                    if (ec.IsRequired)
                    {
                        // Always writes true here, since this branch runs only when the schema
                        // marks the column required.
                        row["required"] = ec.IsRequired;
                        ugr.Cells["required"].Appearance.BackColor = Color.Blue;
                        // ActivateOnly lets the cell take focus but not be edited, so a
                        // schema-required flag cannot be unticked.
                        ugr.Cells["required"].Activation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly; // Not editable if required comes from eddschema
                    }
                    else if (row.IsNull("required")) // Set the required column to false, instead of empty/null
                    {
                        // Replaces DBNull with false so the required column never holds an empty
                        // value.
                        row["required"] = false; // This only happens when manually checked out, fresh colcvt's will have the columns set to false
                    }

                    // Setup the default value
                    if (ec.DefaultValue != null && ec.DefaultValue.ToString().Length > 0)
                    {
                        // Recomputed for the default value on its own, independent of the lookup
                        // result above.
                        found = row.IsNull("default") || row["default"].ToString().Length == 0;
                        if (found)
                        {
                            row["default"] = ec.DefaultValue;
                            ugr.Cells["default"].Appearance.ForeColor = Color.Blue;
                            row[READ_ONLY_DEFAULT] = ec.DefaultValue;
                            ugr.Cells[READ_ONLY_DEFAULT].Appearance.ForeColor = Color.Blue;
                        }
                        else
                        {
                            ugr.Cells["default"].Appearance.ForeColor = Color.Red;
                        }
                        // If the lookup step already added this row, only the DefaultValue flag is
                        // updated and the Lookup flag stays as set.
                        if (!_formatLookup.ContainsKey(ugr))
                            _formatLookup.Add(ugr, new DefaultFormatSettings { DefaultValue = found });
                        else
                            _formatLookup[ugr].DefaultValue = found;
                    }
                }
            }
            // Subscribed only after the defaults are written. CloseLookupFormatSection removes it
            // again; running setup twice without that call would attach the handler twice.
            _formatUltraGrid.AfterCellUpdate += FormatUltraGridAfterCellUpdate;
            // The read-only lookup column is opened for writing at the start of setup and locked
            // again here, after the defaults are filled in.
            _edgeFormat.Config.Tables[_lastAccessedTable].Columns[READ_ONLY_LOOKUP].ReadOnly = true; // Not modifiable
        }

        /// <summary>
        /// Reverses SetupFormatSection. Each value marked as injected is set back to DBNull, so
        /// only user-entered values remain in the config; e.g. a row whose empty lookup got the
        /// schema table name has its lookup, lookupcolumn and includecolumn cleared, while red
        /// (user) values stay.
        /// </summary>
        void CloseLookupFormatSection()
        {
            // Unhooked first so the writes below do not reach the after-update handler.
            _formatUltraGrid.AfterCellUpdate -= FormatUltraGridAfterCellUpdate;
            foreach (UltraGridRow ugr in _formatLookup.Keys)
            {
                DataRow row = (ugr.ListObject as DataRowView).Row;
                if (_formatLookup[ugr].Lookup)
                {
                    row["lookup"] = DBNull.Value;
                    row["lookupcolumn"] = DBNull.Value;
                    row["includecolumn"] = DBNull.Value;
                }

                if (_formatLookup[ugr].DefaultValue)
                {
                    row["default"] = DBNull.Value;
                }
            }
            // Emptied so the next SetupFormatSection starts with no stale rows.
            _formatLookup.Clear();
        }

        // Should be called when a undo or fresh table is loaded
        void CloseFormatSection()
        {
            // With no current table the settings are not written, but the grid is still unbound
            // and the handlers detached below.
            if (_currentTable != null && _currentTable.Length > 0)
            {
                CloseLookupFormatSection();
                // Writes the format-file controls into the config but does not accept or save it,
                // unlike SaveFormatSection.
                _edgeFormat.Config.UpdateFormatFileConfig(_currentTable,
                    ultraCheckEditor1.Checked,
                    ultraComboEditor2.Text, // Lookup Table
                    ultraComboEditor4.Text, // Lookup Column
                    ultraComboEditor1.Text, // Key
                    ultraOptionSet3.CheckedItem == ultraOptionSet3.Items[0], // Update/Insert
                    ultraTextEditor3.Text
                    );

                // Cleared so a later close or save does not write these settings again for the
                // same table.
                _currentTable = null;
            }
            _formatUltraGrid.DataSource = null;
            ultraPanel1.Enabled = false;
            // Detached so that clearing or refilling the controls for another table does not mark
            // the form as needing a save.
            ultraComboEditor2.ValueChanged -= FormatFileValueChanged;
            ultraComboEditor4.ValueChanged -= FormatFileValueChanged;
            ultraComboEditor1.ValueChanged -= FormatFileValueChanged;
            ultraTextEditor3.ValueChanged -= FormatFileValueChanged;
        }

        /// <summary>
        /// The order matters: settings are written, injected schema defaults are blanked, then the
        /// config is accepted and saved, so defaults are never stored as config values. Setup then
        /// runs again to put the defaults back on screen.
        /// </summary>
        void SaveFormatSection()
        {
            if (_currentTable != null && _currentTable.Length > 0)
            {
                _edgeFormat.Config.UpdateFormatFileConfig(_currentTable,
                    ultraCheckEditor1.Checked,
                    ultraComboEditor2.Text, // Lookup Table
                    ultraComboEditor4.Text, // Lookup Column
                    ultraComboEditor1.Text, // Key
                    ultraOptionSet3.CheckedItem == ultraOptionSet3.Items[0],
                    ultraTextEditor3.Text
                    );

                CloseLookupFormatSection();
                _edgeFormat.Config.AcceptChanges();
                _edgeFormat.Config.Save();

                // A table name not in the collection gives null here, and setup is then skipped.
                DataTable dt = _eddFormat.Tables[_lastAccessedTable];
                if (dt != null)
                {
                    SetupFormatSection(dt as EddTable);
                }
            }
        }

        #region Formatting userinterface form control events

        private void FileAttachUltraCheckEditorCheckedChanged(object sender, EventArgs e)
        {
            // The file-attach options panel is enabled exactly when the checkbox is ticked.
            ultraPanel2.Enabled = ultraCheckEditor1.Checked;
        }

        private void upperCaseKeyValuesCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            // Warns only when upper-casing of key values is switched off.
            if (!upperCaseKeyValuesCheckBox.Checked)
                MessageBox.Show(My.Resources.msg_OracleWarning, My.Resources.Title_Warning, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        #endregion

        #region Format user interface utility events

        /// <summary>
        /// Any change to the format-file controls marks the form as needing a save.
        /// </summary>
        void FormatFileValueChanged(object sender, EventArgs e) { _saveRequired = true; }

        #endregion

        #region Format Sub-form Lookup Section
        
        /// <summary>
        /// The column selectors share one "lookupcolumn" value list, rebuilt on each click from the
        /// columns of the row's lookup table. Rvf tables are tried before Edd tables; a leading
        /// empty item lets the user clear the choice, and ebatch and status_flag are left out. A
        /// table name in neither set, such as an enumeration name, leaves the list empty.
        /// </summary>
        private void FormatUltraGridClickCell(object sender, Infragistics.Win.UltraWinGrid.ClickCellEventArgs e)
        {
            if (e.Cell.Column.Key.Equals("lookupcolumn") ||
                e.Cell.Column.Key.Equals("filter_column") ||
                e.Cell.Column.Key.Equals(FILTER_COLUMN_2) ||
                e.Cell.Column.Key.Equals("includecolumn"))
            {
                // Cleared first so entries from the previously clicked row do not remain.
                _formatUltraGrid.DisplayLayout.ValueLists["lookupcolumn"].ValueListItems.Clear();
                // "as String" gives null for DBNull, so an empty lookup cell takes the message
                // branch.
                String tableName = e.Cell.Row.Cells["lookup"].Value as String;
                if (tableName != null)
                {
                    // Rvf lookups
                    if (_edgeFormat.Rvf.Tables.Contains(tableName))
                    {
                        _formatUltraGrid.DisplayLayout.ValueLists["lookupcolumn"].ValueListItems.Add(String.Empty);
                        foreach (DataColumn dc in _edgeFormat.Rvf.Tables[tableName].Columns)
                        {
                            if (!dc.ColumnName.Equals("ebatch") && !dc.ColumnName.Equals("status_flag"))
                                _formatUltraGrid.DisplayLayout.ValueLists["lookupcolumn"].ValueListItems.Add(dc.ColumnName, dc.ColumnName);
                        }
                        _formatUltraGrid.DisplayLayout.ValueLists["lookupcolumn"].SortStyle = Infragistics.Win.ValueListSortStyle.Ascending;
                    }
                        // Edd lookups
                    else if (_edgeFormat.Edd.Tables.Contains(tableName)) // Defaulting to reference columns since alot of tables in rvf don't have reference columns
                    {
                        _formatUltraGrid.DisplayLayout.ValueLists["lookupcolumn"].ValueListItems.Add(String.Empty);
                        foreach (DataColumn dc in _edgeFormat.Edd.Tables[tableName].Columns)
                        {
                            if (!dc.ColumnName.Equals("ebatch") && !dc.ColumnName.Equals("status_flag"))
                                _formatUltraGrid.DisplayLayout.ValueLists["lookupcolumn"].ValueListItems.Add(dc.ColumnName, dc.ColumnName);
                        }
                        _formatUltraGrid.DisplayLayout.ValueLists["lookupcolumn"].SortStyle = Infragistics.Win.ValueListSortStyle.Ascending;
                    }
                }
                else
                {
                    MessageBox.Show(My.Resources.msg_SelectLookupValue);
                }
            }
            else if (e.Cell.Column.Key.Equals("filter_value")) // Grab the values in the filter column
            {
                String tableName = e.Cell.Row.Cells["lookup"].Value as String;
                String columnName = e.Cell.Row.Cells["lookupcolumn"].Value as String;
                // && binds tighter than ||. The message shows when there is no lookup table, or
                // when no column is chosen while the list has entries. After an enumeration lookup
                // the list is empty, so a missing column is accepted there.
                if (tableName == null || 
                    columnName == null && _formatUltraGrid.DisplayLayout.ValueLists["lookupcolumn"].ValueListItems.Count > 0) // This is for Enumeration lookups
                {
                    MessageBox.Show(My.Resources.msg_SelectLookupValueColumn);
                }
            }
            else if (e.Cell.Column.Key.Equals("related")) // Grab the values in the filter column
            {
                // Unlike the lookup-column list, "related" is filled only from Rvf tables; for any
                // other table it stays empty.
                _formatUltraGrid.DisplayLayout.ValueLists["related"].ValueListItems.Clear();
                String tableName = e.Cell.Row.Cells["lookup"].Value as String;
                if (_edgeFormat.Rvf.Tables.Contains(tableName))
                {
                    _formatUltraGrid.DisplayLayout.ValueLists["related"].ValueListItems.Add(String.Empty);
                    foreach (DataColumn dc in _edgeFormat.Rvf.Tables[tableName].Columns)
                    {
                        if (!dc.ColumnName.Equals("ebatch") && !dc.ColumnName.Equals("status_flag"))
                            _formatUltraGrid.DisplayLayout.ValueLists["related"].ValueListItems.Add(dc.ColumnName, dc.ColumnName);
                    }
                    _formatUltraGrid.DisplayLayout.ValueLists["related"].SortStyle = Infragistics.Win.ValueListSortStyle.Ascending;
                }
            }
        }

        #endregion

        #region Format Sub-form Visible Section

        private void FormatUltraGridContextMenuStripItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            SetVisible(e.ClickedItem.Text);
        }

        private void ToolStripVisibleClick(object sender, EventArgs e)
        {
            SetVisible((sender as ToolStripButton).Text);
        }

        void SetVisible(String text)
        {
            // Only the exact text "Set all visible" gives true; any other menu or button text sets
            // every row to hidden.
            bool v = text.Equals("Set all visible");
            // Writes to each row of the bound DataTable, not to the grid rows.
            foreach (DataRow dr in (_formatUltraGrid.DataSource as DataTable).Rows)
            {
                dr["visible"] = v;
            }
        }

        #endregion

        void FormatUltraGridAfterRowUpdate(object sender, Infragistics.Win.UltraWinGrid.RowEventArgs e)
        {
            // Any committed row edit in the format grid marks the form as needing a save.
            _saveRequired = true;
        }
        #endregion
        #region EnumEdit Section

        /// <summary>
        /// Change events are suppressed while the controls are filled, and the caller's flag is
        /// restored at the end. A null type disables the enum groups and unbinds the three combos;
        /// otherwise each enumeration facet becomes a list item whose Tag is the facet, which is
        /// what the delete handler removes.
        /// </summary>
        void DisplayEnumSection(XmlSchemaSimpleType enumSchemaType)
        {
            bool tmpIgnoreChange = ignoreChangeEvents;
            ignoreChangeEvents = true;
            _enumUltraPanel.BringToFront();
            _enumUltraPanel.Enabled = enumSchemaType != null;
            _enumUltraListView.Items.Clear();
            // Separator state is reset so values from the previously shown type do not carry over.
            _separatorUltraTextEditor.Tag = null;
            _separatorUltraTextEditor.Text = String.Empty;
            _separatorUltraTextEditor.Enabled = false;
            ultraTextEditor_selectFilter.Tag = null;
            if (enumSchemaType != null)
            {
                groupBox_enumValues.Enabled = true;
                groupBox_enumMultiSelect.Enabled = true;
                groupBox_enumDynamic.Enabled = true;
                XmlSchemaSimpleTypeRestriction ssr = enumSchemaType.Content as XmlSchemaSimpleTypeRestriction;
                foreach (XmlSchemaEnumerationFacet xse in ssr.Facets.OfType<XmlSchemaEnumerationFacet>())
                {
                    UltraListViewItem item = new UltraListViewItem(xse.Value, new object[] { xse.Value });
                    item.Tag = xse;
                    _enumUltraListView.Items.Add(item);
                    if (xse.UnhandledAttributes != null)
                    {
                        // The break leaves only this facet's attribute loop, so when several
                        // facets have a separator attribute the last one wins.
                        foreach (XmlAttribute xa in xse.UnhandledAttributes)
                        {
                            // Matched without regard to case, so "Separator" or "SEPARATOR" also
                            // count.
                            if (xa.LocalName.ToLower().Equals("separator"))
                            {
                                _separatorUltraTextEditor.Text = xa.Value;
                                break;
                            }
                        }
                    }
                }
                
                // Set the separator checkbox correctly
                if (_separatorUltraCheckEditor.Checked != _separatorUltraTextEditor.Text.Length > 0)
                {
                    ignoreChangeEvents = false;
                    _separatorUltraCheckEditor.Checked = !_separatorUltraCheckEditor.Checked;
                    ignoreChangeEvents = true;
                }
                else
                {
                    ignoreChangeEvents = false;
                    _separatorUltraCheckEditor_CheckedChanged(_separatorUltraCheckEditor, new EventArgs());
                    ignoreChangeEvents = true;
                }

                IEnumerable<XmlSchemaMaxLengthFacet> xsml = ssr.Facets.OfType<XmlSchemaMaxLengthFacet>();
                // Only a maxLength facet whose value fails to parse falls back to 40; with no such
                // facet the field keeps whatever value it had before.
                if (xsml.Count() > 0 && !Int32.TryParse(xsml.ElementAt(0).Value, out _currentEnumMaxLength))
                {
                    _currentEnumMaxLength = 40;
                }

                // Prep for controls to store the dynamic info
                ultraTextEditor_selectFilter.Tag = enumSchemaType;
                string dynTable = string.Empty, displayFilterField = string.Empty, valueFilterField = string.Empty, filterValue = string.Empty;
                // The four strings are filled through ref; the return value is used below as the
                // state of the dynamic checkbox.
                bool dynamicChecked = _edgeFormat.GetDynamicEnumParams(enumSchemaType, ref dynTable, ref displayFilterField, ref valueFilterField, ref filterValue);

                // Populate the table pull down
                DataTable dt = _edgeFormat.Rvf.Tables[dynTable];
                // The tables are copied into a list so they can be sorted by name before binding.
                List<DataTable> tmp = new List<DataTable>();
                foreach (DataTable tmpDT in _edgeFormat.Rvf.Tables)
                {
                    tmp.Add(tmpDT);
                }
                tmp.Sort(TableSort);
                // New columns load hidden, so only TableName is made visible below.
                ultraCombo_filterTable.DisplayLayout.NewColumnLoadStyle = Infragistics.Win.UltraWinGrid.NewColumnLoadStyle.Hide;
                ultraCombo_filterTable.DataSource = tmp;
                ultraCombo_filterTable.DisplayLayout.Bands[0].Columns["TableName"].Hidden = false;
                ultraCombo_filterTable.ValueMember = "TableName";
                ultraCombo_filterTable.Text = dynTable;
                ultraCombo_filterTable.DisplayLayout.PerformAutoResizeColumns(false, Infragistics.Win.UltraWinGrid.PerformAutoSizeType.VisibleRows);

                // Select the table
                if (dt != null)
                {
                    foreach (UltraGridRow ugr in ultraCombo_filterTable.Rows)
                    {
                        // Compared by reference, so only the exact table object returned for
                        // dynTable is selected.
                        if (ugr.ListObject == dt)
                        {
                            ugr.Selected = true;
                            break; // Break earlier
                        }
                    }
                }

                // Populate the columns
                updateEnumFieldCombo(dt, ultraCombo_filterField, displayFilterField);
                // The same table fills the display-field combo and the value-field combo, each
                // selecting its own saved field.
                updateEnumFieldCombo(dt, ultraCombo_filterField2, valueFilterField);
                // Selection is done in the previous method
                ultraTextEditor_selectFilter.Text = filterValue;
                ultraCheckEditor_dynamic.Checked = dynamicChecked;
                // Called directly so the enabled state of the dynamic fields follows the checkbox
                // even when the assignment left its value unchanged.
                ultraCheckEditor_dynamic_CheckedChanged(ultraCheckEditor_dynamic, new EventArgs()); // To make sure the field disable
            }
            else
            {
                groupBox_enumValues.Enabled = false;
                groupBox_enumMultiSelect.Enabled = false;
                groupBox_enumDynamic.Enabled = false;
                ultraCombo_filterField.DataSource = null;
                ultraCombo_filterField2.DataSource = null;
                ultraCombo_filterTable.DataSource = null;
            }
            ignoreChangeEvents = tmpIgnoreChange;
        }

        int TableSort(DataTable x, DataTable y)
        {
            // Culture-sensitive comparison of table names, giving the order of the table
            // pull-down.
            return String.Compare(x.TableName, y.TableName);
        }

        /// <summary>
        /// A null table binds an empty column list while still enabling the combo. A saved field is
        /// selected only when it is named and the table actually has that column, since the Columns
        /// indexer returns null for an unknown name.
        /// </summary>
        void updateEnumFieldCombo(DataTable Table, Infragistics.Win.UltraWinGrid.UltraCombo filterField, string enumDisplayField)
        {
            filterField.Enabled = true;
            List<DataColumn> tmp = new List<DataColumn>();
            if (Table != null)
            {
                foreach (DataColumn dt in Table.Columns)
                {
                    tmp.Add(dt);
                }
            }
            tmp.Sort(FieldSort);
            var tmpIgnoreChange = ignoreChangeEvents;
            // Suppressed only for the rebinding and selection, then restored to the caller's
            // value.
            ignoreChangeEvents = true;
            filterField.DisplayLayout.NewColumnLoadStyle = Infragistics.Win.UltraWinGrid.NewColumnLoadStyle.Hide;
            filterField.DataSource = tmp;
            filterField.DisplayLayout.Bands[0].Columns["ColumnName"].Hidden = false;
            filterField.ValueMember = "ColumnName";
            filterField.DisplayLayout.PerformAutoResizeColumns(false, Infragistics.Win.UltraWinGrid.PerformAutoSizeType.VisibleRows);
            if (!String.IsNullOrEmpty(enumDisplayField) && Table != null)
            {
                DataColumn dc = Table.Columns[enumDisplayField];
                if (dc != null)
                {
                    foreach (UltraGridRow ugr in filterField.Rows)
                    {
                        if (ugr.ListObject == dc)
                        {
                            ugr.Selected = true;
                            break; // Break earlier
                        }
                    }
                }
            }
            ignoreChangeEvents = tmpIgnoreChange;
        }

        int FieldSort(DataColumn x, DataColumn y)
        {
            // Culture-sensitive comparison of column names, giving the order of the field combos.
            return String.Compare(x.ColumnName, y.ColumnName);
        }

        void CloseEnumSection()
        {
            // Only disables the panel; the list view and combos keep their contents until the next
            // DisplayEnumSection.
            _enumUltraPanel.Enabled = false;
        }

        void EnumUltraListViewItemSelectionChanged(object sender, Infragistics.Win.UltraWinListView.ItemSelectionChangedEventArgs e)
        {
            // Delete and edit are enabled together, whenever at least one item is selected.
            _deleteEnumUltraButton.Enabled = _editEnumUltraButton.Enabled = e.SelectedItems.Count > 0;
        }

        void DeleteEnumUltraButtonClick(object sender, EventArgs e)
        {
            // The enumeration for upper-casing key fields is protected and cannot lose entries.
            if (_categoryUltraTree.SelectedNodes[0].Text.Equals("ConvertKeyFieldsToUpper"))
            {
                MessageBox.Show(My.Resources.msg_KeyFieldsUpperCannotBeEdited, My.Resources.Title_Warning, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            else if (_enumUltraListView.SelectedItems.Count == 1 && DialogResult.Yes == MessageBox.Show(this, My.Resources.msg_AreYouSure, My.Resources.Title_Delete, MessageBoxButtons.YesNo))
            {
                // The selected tree node's Tag holds the schema type shown in the list.
                XmlSchemaSimpleType spt = _categoryUltraTree.SelectedNodes[0].Tag as XmlSchemaSimpleType;
                XmlSchemaEnumerationFacet xsef = _enumUltraListView.SelectedItems[0].Tag as XmlSchemaEnumerationFacet;
                (spt.Content as XmlSchemaSimpleTypeRestriction).Facets.Remove(xsef);
                // The facet is taken from the item's Tag before the item is removed, so schema and
                // list view stay in step.
                _enumUltraListView.Items.Remove(_enumUltraListView.SelectedItems[0]);
                // _enumChanged is set alongside the general save flag, marking the enumeration as
                // edited.
                _saveRequired = _enumChanged = true;
            }
        }

        #endregion
    }
}
