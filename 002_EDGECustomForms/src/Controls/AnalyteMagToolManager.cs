/*
 * Builds two Infragistics popup menus from an EddPackage's analyte group and member tables, and
 * uses them to show or hide analyte result columns in a DataTableProxyMulti. One menu has a
 * submenu per group with a state button per CAS number, and the other has "Show All" and "Hide
 * All" buttons per group. Each tool key holds its meaning as parts joined by the property
 * delimiter, such as root key, group code and CAS number, or root key, group code and
 * "True"/"False". ToolClicked and UpdateListOfSelectedAnalytes split those keys back apart. After
 * each change, UpdateListOfSelectedAnalytes reads visibility back from the result table to set
 * checks and bold captions, while static SaveAnalyte and RestoreAnalyte keep checked group/CAS
 * pairs as one string in the form's format settings.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Data;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinGrid;
using SyreRa.EDP;
using SyreRa.EDGE.Data;
using SyreRa.EDGE.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

namespace EDGE.CustomForms.Controls {
    /// <summary>
    /// Created for Parameter/Result Screen
    /// </summary>
    public class AnalyteMagToolManager {
        /// <summary>
        /// Setting name under which SaveAnalyte stores, and RestoreAnalyte reads, the list of
        /// checked group/CAS pairs.
        /// </summary>
        private const String VALUE_LOCK_LIST = "lock.list";
        /// <summary>
        /// Separates pairs in the stored list, with DELIM_PROP separating group from CAS, e.g.
        /// "GRP1,50-00-0|GRP2,71-43-2".
        /// </summary>
        private const char DELIM_LIST = '|';
        /// <summary>
        /// The static methods split menu keys with this fixed comma, not with the instance's
        /// _delimProp.
        /// </summary>
        private const char DELIM_PROP = ',';

        /// <summary>
        /// Field name handed to every result table call alongside the group code and CAS number.
        /// </summary>
        private String _fieldName_FieldParameter = "cas_rn"; // for Parameter Screen "cas_rn"
        /// <summary>
        /// Root tool keys; both must already exist in the toolbar manager or setup and refresh do
        /// nothing.
        /// </summary>
        private String _keyMenuMag = "Menu.MAG";
        private String _keyMenuAnlyte = "Menu.Analyte";
        /// <summary>
        /// Joins key parts, e.g. "Menu.Analyte,GRP1,50-00-0" for an analyte button or
        /// "Menu.MAG,GRP1,True" for a group button.
        /// </summary>
        private String _delimProp = ",";

        /// <summary>
        /// True while UpdateListOfSelectedAnalytes sets check states; ToolClicked does nothing
        /// while it is set.
        /// </summary>
        private bool dmUpdatingAnl;
        /// <summary>
        /// Both the source of current column visibility and the target of show/hide requests.
        /// </summary>
        private DataTableProxyMulti _resultTable;
        /// <summary>
        /// Stays null until SetupAnalyteMagMenu runs, so UpdateListOfSelectedAnalytes does nothing
        /// before setup.
        /// </summary>
        UltraToolbarsManager _ultraToolbarsManager;

        public AnalyteMagToolManager(DataTableProxyMulti resultTable) {
            this._resultTable = resultTable;
        }

        /// <summary>
        /// Chains to the first constructor for the result table, then replaces the default keys,
        /// field name and delimiter.
        /// </summary>
        public AnalyteMagToolManager(String fieldName_FieldParameter, String keyMenuMag,String keyMenuAnlyte, String delimProp, DataTableProxyMulti resultTable) : this(resultTable) {
            this._fieldName_FieldParameter = fieldName_FieldParameter;
            this._keyMenuMag = keyMenuMag;
            this._keyMenuAnlyte = keyMenuAnlyte;
            this._delimProp = delimProp;
        }
                
        /// <summary>
        /// Attaches the click handler, then builds both menus only when both root tools exist, and
        /// disables both menus when the package lacks the groups table.
        /// </summary>
        public void SetupAnalyteMagMenu(String analyteGroupsTableKey, String analyteGroupMembersTableKey, EddPackage rvf,
                                        UltraToolbarsManager ultraToolbarsManager) {
            
            this._ultraToolbarsManager = ultraToolbarsManager;
            ultraToolbarsManager.ToolClick += new ToolClickEventHandler(ToolClicked);

            // Checks the stored manager rather than the parameter; after the assignment above they
            // refer to the same instance.
            if (_ultraToolbarsManager != null && _ultraToolbarsManager.Tools.Exists(_keyMenuAnlyte) && _ultraToolbarsManager.Tools.Exists(_keyMenuMag)) {
                if (rvf.Tables.Contains(analyteGroupsTableKey)) {
                    // Get list of available analyte groups
                    DataRow[] drGroups = null;
                    // When the table has a group_type column, only groups whose type contains
                    // "field" are offered; otherwise every group is.
                    if (rvf.Tables[analyteGroupsTableKey].Columns.Contains("group_type")) {
                        drGroups = rvf.Tables[analyteGroupsTableKey].Select("group_type like '%field%'");
                    }
                    else {
                        drGroups = rvf.Tables[analyteGroupsTableKey].Select();
                    }

                    // remove analytes that do not have members (like field group)
                    List<String> availMags = new List<string>();
                    foreach (DataRow dr in drGroups) {
                        String groupCode = dr["method_analyte_group_code"].ToString();
                        // Single quotes are doubled so the code is a valid DataTable filter
                        // literal, e.g. O'X becomes 'O''X'.
                        DataRow[] drMems = rvf.Tables[analyteGroupMembersTableKey].Select(String.Format("method_analyte_group_code = '{0}'", groupCode.Replace("'", "''")));
                        if (drMems.Length > 0) {
                            // A group whose code equals a column name of the groups table is left
                            // out even if it has members.
                            if (!dr.Table.Columns.Contains(groupCode)) { // do not allow it to clash with any field name
                                availMags.Add(groupCode);
                            }
                        }
                    }

                    ultraToolbarsManager.Tools[_keyMenuAnlyte].SharedProps.Enabled = true;
                    ultraToolbarsManager.Tools[_keyMenuMag].SharedProps.Enabled = true;

                    // Both menus receive the same filtered list, so every analyte submenu has a
                    // matching group menu entry.
                    SetupMenuChooserAnalyte(availMags, rvf, ultraToolbarsManager);
                    SetupMenuChooserMag(availMags, ultraToolbarsManager);
                    
                }
                else {
                    ultraToolbarsManager.Tools[_keyMenuAnlyte].SharedProps.Enabled = false;
                    ultraToolbarsManager.Tools[_keyMenuMag].SharedProps.Enabled = false;
                }
            }
        }

        /// <summary>Populates the 'Choose Group' menu with available Analyte Groups</summary>
        private void SetupMenuChooserMag(List<String> availMags, UltraToolbarsManager ultraToolbarsManager) {
            if (ultraToolbarsManager.Tools.Exists(_keyMenuMag)) {
                PopupMenuTool popAnalytes = ultraToolbarsManager.Tools[_keyMenuMag] as PopupMenuTool;
                if (popAnalytes != null) {
                    // Clearing removes only this menu's entries; tools registered in the manager
                    // under the same keys remain and are reused below.
                    popAnalytes.Tools.Clear();

                    foreach (String mag in availMags.ToArray()) {
                        // For group GRP1 these give "Menu.MAG,GRP1", "Menu.MAG,GRP1,True" and
                        // "Menu.MAG,GRP1,False".
                        String keyMag = _keyMenuMag + _delimProp + mag;
                        String keyMenuMagCheck = keyMag + _delimProp + Boolean.TrueString;
                        String keyMenuMagUnCheck = keyMag + _delimProp + Boolean.FalseString;

                        // The two buttons are created and attached only when the group's submenu
                        // is first made; on later runs the existing submenu keeps them.
                        if (!ultraToolbarsManager.Tools.Exists(keyMag)) {
                            PopupMenuTool menuAnalyte = new PopupMenuTool(keyMag);
                            menuAnalyte.SharedProps.Caption = mag;
                            ultraToolbarsManager.Tools.Add(menuAnalyte);

                            ButtonTool btnSelect = new ButtonTool(keyMenuMagCheck);
                            btnSelect.SharedProps.Caption = "Show All Members";
                            ultraToolbarsManager.Tools.Add(btnSelect);
                            menuAnalyte.Tools.AddTool(keyMenuMagCheck);

                            ButtonTool btnDeselect = new ButtonTool(keyMenuMagUnCheck);
                            btnDeselect.SharedProps.Caption = "Hide All Members";
                            ultraToolbarsManager.Tools.Add(btnDeselect);
                            menuAnalyte.Tools.AddTool(keyMenuMagUnCheck);
                        }

                        // Runs for both new and reused submenus, rebuilding the visible list after
                        // the Clear above.
                        popAnalytes.Tools.AddTool(keyMag);
                    }


                }
            }
        }

        /// <summary>Populates the 'Choose Analyte' menu</summary>
        private void SetupMenuChooserAnalyte(List<String> availMags, EddPackage rvf, UltraToolbarsManager ultraToolbarsManager) {
            // Add Top-Level Menu List from 'availMags'
            // Then populate each menu with analytes

            String keyMenuMag = String.Empty;

            if (ultraToolbarsManager.Tools.Exists(_keyMenuAnlyte)) {
                PopupMenuTool popAnalytes = ultraToolbarsManager.Tools[_keyMenuAnlyte] as PopupMenuTool;
                if (popAnalytes != null) {
                    popAnalytes.Tools.Clear();

                    foreach (String analyteGroup in availMags) {
                        keyMenuMag = _keyMenuAnlyte + _delimProp + analyteGroup;

                        // A reused submenu gets its caption refreshed instead of being recreated.
                        if (!ultraToolbarsManager.Tools.Exists(keyMenuMag)) {
                            PopupMenuTool menuAnalyte = new PopupMenuTool(keyMenuMag);
                            menuAnalyte.SharedProps.Caption = analyteGroup;
                            ultraToolbarsManager.Tools.Add(menuAnalyte);
                        }
                        else {
                            ultraToolbarsManager.Tools[keyMenuMag].SharedProps.Caption = analyteGroup;
                        }

                        popAnalytes.Tools.AddTool(keyMenuMag);
                    }

                    // Add choices to each sub-menu
                    if (rvf.Tables.Contains("rt_mth_anl_group_member")) {
                        foreach (String availMag in availMags) {

                            // The cast cannot miss, since the loop above registered this key as a
                            // PopupMenuTool.
                            PopupMenuTool popAnalyte = (PopupMenuTool)ultraToolbarsManager.Tools[_keyMenuAnlyte + _delimProp + availMag];
                            popAnalyte.Tools.Clear();

                            // Same quote doubling as in SetupAnalyteMagMenu.
                            DataRow[] drAnlGrpMembers = rvf.Tables["rt_mth_anl_group_member"].Select(String.Format("method_analyte_group_code = '{0}'", availMag.Replace("'", "''")));

                            foreach (DataRow dr in drAnlGrpMembers) {
                                try {
                                    String cas = dr["cas_rn"].ToString();
                                    String caption = cas;
                                    // The caption falls back to the CAS number when chemical_name
                                    // is DBNull.
                                    if (!dr["chemical_name"].Equals(DBNull.Value) && dr["chemical_name"] != null) {
                                        caption = dr["chemical_name"].ToString();
                                    }
                                                                            
                                    // Third key part is the CAS number; ToolClicked and
                                    // UpdateListOfSelectedAnalytes read it back as keyParts[2].
                                    keyMenuMag = _keyMenuAnlyte + _delimProp + availMag + _delimProp + cas;
                                    if (!ultraToolbarsManager.Tools.Exists(keyMenuMag)) {
                                        // New buttons start unchecked;
                                        // UpdateListOfSelectedAnalytes later sets the real state
                                        // from the result table.
                                        StateButtonTool menuBtnAnalyte = new StateButtonTool(keyMenuMag);
                                        menuBtnAnalyte.SharedProps.Caption = caption;
                                        menuBtnAnalyte.Checked = false;
                                        ultraToolbarsManager.Tools.Add(menuBtnAnalyte);
                                    }
                                    else {
                                        ultraToolbarsManager.Tools[keyMenuMag].SharedProps.Caption = caption;
                                    }

                                    // The member is added whether the tool was just created or
                                    // reused.
                                    popAnalyte.Tools.AddTool(keyMenuMag);
                                    
                                }
                                catch (Exception) {
                                }
                            }
                        }

                    }
                }
            }
        }
        
        /// <summary>
        /// For each group submenu, checks every CAS button whose column is visible and bolds both
        /// the submenu and the matching group menu when at least one member is visible.
        /// </summary>
        public void UpdateListOfSelectedAnalytes() {
            if (_ultraToolbarsManager != null && _ultraToolbarsManager.Tools.Exists(_keyMenuAnlyte) && _ultraToolbarsManager.Tools.Exists(_keyMenuMag)) {
                dmUpdatingAnl = true;

                PopupMenuTool popAnalytes = _ultraToolbarsManager.Tools[_keyMenuAnlyte] as PopupMenuTool;
                if (popAnalytes != null) {
                    foreach (PopupMenuTool menuFieldAnalytes in popAnalytes.Tools) {

                        String analyteGroup = string.Empty;
                        bool bIsGroupChecked = false;

                        // Adjust Individual Analytes
                        foreach (StateButtonTool menuAnalyte in menuFieldAnalytes.Tools) {
                            // "Menu.Analyte,GRP1,50-00-0" splits into GRP1 at index 1 and 50-00-0
                            // at index 2.
                            String[] keyParts = menuAnalyte.Key.Split(new String[] { _delimProp }, StringSplitOptions.None);
                            analyteGroup = keyParts[1];
                            String cas = keyParts[2];

                            // ResultTable datacolumn is by cas_rn
                            menuAnalyte.Checked = (bool)_resultTable.IsVisibleResultColumn(analyteGroup, _fieldName_FieldParameter, cas);
                            // Any single visible member marks the whole group as shown.
                            bIsGroupChecked = bIsGroupChecked || menuAnalyte.Checked;
                        }

                        // now that we know what has changed, add the group ischecked to every child
                        if (bIsGroupChecked) { // at least ONE is checked
                            menuFieldAnalytes.SharedProps.AppearancesSmall.Appearance.FontData.Bold = DefaultableBoolean.True;
                        }
                        else {
                            menuFieldAnalytes.SharedProps.AppearancesSmall.Appearance.FontData.Bold = DefaultableBoolean.False;
                        }

                        // The group code comes from the last member key read above and selects the
                        // matching group entry in the other menu.
                        PopupMenuTool popMag = _ultraToolbarsManager.Tools[_keyMenuMag + _delimProp + analyteGroup] as PopupMenuTool;
                        if (popMag != null) {
                            if (bIsGroupChecked) {
                                popMag.SharedProps.AppearancesSmall.Appearance.FontData.Bold = DefaultableBoolean.True;
                            }
                            else {
                                popMag.SharedProps.AppearancesSmall.Appearance.FontData.Bold = DefaultableBoolean.False;
                            }
                        }
                    }
                }

                // Reset only inside the branch, since the flag is set only there.
                dmUpdatingAnl = false;
            }
        }
        
        /// <summary>
        /// Analyte group chooser button click. Show analyte
        /// columns grouped by CAS number and analyte group.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ToolClicked(object sender, ToolClickEventArgs e) {
            // Clicks arriving while check states are being set are ignored.
            if (!dmUpdatingAnl) {
                // The analyte prefix is tested first; a key matching neither prefix is ignored.
                if(e.Tool.Key.StartsWith(this._keyMenuAnlyte)) {
                    String[] keyParts = e.Tool.Key.Split(new String[] { this._delimProp }, StringSplitOptions.None);
                    String analyteGroup = keyParts[1];
                    String cas = keyParts[2];
                    StateButtonTool stateBtnAnl = e.Tool as StateButtonTool;
                    // The button's Checked value after the click chooses whether to show or hide
                    // that one column.
                    _resultTable.ShowResultIndividual(analyteGroup, _fieldName_FieldParameter, cas, stateBtnAnl.Checked);
                    UpdateListOfSelectedAnalytes();
                } else if (e.Tool.Key.StartsWith(this._keyMenuMag)) {
                    String[] keyParts = e.Tool.Key.Split(new String[] { this._delimProp }, StringSplitOptions.None);
                    String analyteGroup = keyParts[1];
                    String booleanCheck = keyParts[2];
                    // The third key part is Boolean.TrueString or Boolean.FalseString, so "True"
                    // shows the whole group and "False" hides it.
                    Boolean showGroup = Boolean.Parse(booleanCheck);
                    _resultTable.ShowResultGroup(analyteGroup, _fieldName_FieldParameter, showGroup);
                    // Refreshing after the table change brings the checks and bold captions in
                    // line with the result.
                    UpdateListOfSelectedAnalytes();
                }
            }
        }

        /// <summary>
        /// Save the 'Locked' analyte columns to the form.
        /// </summary>
        /// <param name="form"></param>
        /// <param name="analytePopupMenu"></param>
        public static void SaveAnalyte(ITabForm form, PopupMenuTool analytePopupMenu) {
            // Walks each group submenu of the given menu and appends checked buttons as group,CAS
            // pairs joined by '|'.
            StringBuilder sbLock = new StringBuilder();
            foreach (PopupMenuTool menu in analytePopupMenu.Tools) {
                foreach (StateButtonTool menuAnl in menu.Tools) {
                    String[] keyParts = menuAnl.Key.Split(DELIM_PROP);
                    String analyteGroup = keyParts[1];
                    String cas = keyParts[2];
                    if (menuAnl.Checked) {
                        // The separator goes before every pair except the first, so there is no
                        // leading or trailing '|'.
                        if (sbLock.Length > 0) {
                            sbLock.Append(DELIM_LIST);
                        }
                        sbLock.Append(analyteGroup);
                        sbLock.Append(DELIM_PROP);
                        sbLock.Append(cas);
                    }
                }
            }
            
            String lockList = sbLock.ToString();
            // When nothing is checked an empty string is stored, which RestoreAnalyte reads back
            // as one pair with no comma and skips.
            Main.GetInstance().SetValueForFormatTab(ref form, VALUE_LOCK_LIST, lockList);
        }

        /// <summary>
        /// Restore the 'Locked' analyte columns to the form.
        /// </summary>
        /// <param name="form"></param>
        /// <param name="resultTable"></param>
        public static void RestoreAnalyte(ITabForm form, DataTableProxyMulti resultTable, AnalyteMagToolManager analyteMagToolManager, UltraToolbarsManager ultraToolbarsManager) {
            // Collapse the analyte column groups
            List<String> availMags = null;
            // availMags is passed by reference as null and is not read afterwards.
            resultTable.ShowResultGroups(ref availMags);

            // Retrieve the 'Locked' analyte columns from the form
            String lockList = Main.GetInstance().GetValueForFormatTab(ref form, VALUE_LOCK_LIST, null);
            // Null is the default passed in, meaning nothing was saved; restoring pairs is skipped
            // but the checks are still refreshed.
            if (lockList != null) {
                String[] lockPairs = lockList.Split(DELIM_LIST);
                foreach (String lockPair in lockPairs) {
                    String[] keyParts = lockPair.Split(DELIM_PROP);
                    // Parts without a comma, such as the empty list, are skipped.
                    if (keyParts.Length > 1) {
                        // A pair whose show call throws is skipped and the remaining pairs are
                        // still restored.
                        try {
                            String analyteGroup = keyParts[0];
                            String cas = keyParts[1];

                            // Uses the manager's own field name so the restored columns match
                            // those its menus control.
                            resultTable.ShowResultIndividual(analyteGroup, analyteMagToolManager._fieldName_FieldParameter, cas, true);
                        }
                        catch (Exception) {
                        }
                    }
                }
            }

            // update check boxes
            analyteMagToolManager.UpdateListOfSelectedAnalytes();
        }

    }
}
