/*
 * Lets a user edit the enumeration types of a format's enum schema, set a separator, edit
 * captions, and import enum or config files into the current format. The enum tree nodes carry
 * XmlSchemaSimpleType objects read from the format's "-enum.xml" file. The list view items carry
 * the XmlSchemaEnumerationFacet objects of the selected type's restriction, so list edits change
 * the in-memory schema directly. Every edit raises the shared _saveRequired and _enumChanged
 * flags. An import reads the chosen file and the current enum file into oldEnumerationList and
 * currentEnumerationList, then merges them and writes the result over the current file.
 */
using SyreRa.EDGE;
using SyreRa.EDGE.FormatConfig;
using SyreRa.EDGE.Forms;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Schema;
using Infragistics.Win;
using Infragistics.Win.UltraWinListView;
using Infragistics.Win.UltraWinTree;
using log4net;
using System.Xml.Serialization;

namespace EDGE_Configuration.Forms {
    public partial class ConfigurationForm : System.Windows.Forms.Form, IPluginForm, IEdgeConfigTool  {

        /// <summary>
        /// Renames the single selected enum value. The dialog opens with the current value, limited
        /// to _currentEnumMaxLength characters. If the new text differs and matches no item, the
        /// facet is changed in place and the list item is rebuilt at its old position. Example:
        /// with A,B,C and B renamed to D, oldIndex is 1, removing B leaves A,C, and inserting at 1
        /// gives A,D,C.
        /// </summary>
        private void EditEnumUltraButtonClick(object sender, EventArgs e) {
            // Reads SelectedNodes[0] without a count check, so a tree node must be selected when
            // the button is used.
            if (_categoryUltraTree.SelectedNodes[0].Text.Equals("ConvertKeyFieldsToUpper")) {
                MessageBox.Show(My.Resources.msg_KeyFieldsUpperCannotBeEdited, My.Resources.Title_Warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            bool exitSelection = false;

            if (this._enumUltraListView.SelectedItems.Count == 1) {
                // The Tag holds the facet object that is part of the schema, so reading and
                // writing its Value reads and writes the schema.
                string newValue = (this._enumUltraListView.SelectedItems[0].Tag as XmlSchemaEnumerationFacet).Value;

                if (DialogResult.OK == QuestionDialog.ShowQuestionDialog(My.Resources.Title_Enum, My.Resources.msg_UpdateEnumValue, ref newValue,_currentEnumMaxLength)) {
                    // Returning the same text is a silent no-op, so the dirty flags stay unset.
                    if ((this._enumUltraListView.SelectedItems[0].Tag as XmlSchemaEnumerationFacet).Value == newValue)
                        exitSelection = true;
                    //Check for duplicate enum
                    if(!exitSelection) {
                        // The selected item is included in this scan, which is only safe because
                        // the unchanged case has already exited. Equals is ordinal, so values
                        // differing only in case are not duplicates.
                        foreach (UltraListViewItem item in _enumUltraListView.Items) {
                            if (item.Value.Equals(newValue)) {
                                MessageBox.Show(My.Resources.msg_EnumValueExist, My.Resources.Title_Warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                                exitSelection = true;
                                break;
                            }
                        }
                    }
                    
                    if (!exitSelection) {
                        (this._enumUltraListView.SelectedItems[0].Tag as XmlSchemaEnumerationFacet).Value = newValue;

                        // The index must be read before the removal, because Remove shifts every
                        // later item down by one.
                        int oldIndex = this._enumUltraListView.Items.IndexOf(this._enumUltraListView.SelectedItems[0]);

                        // A new item is built instead of relabelling the old one; it shares the
                        // same facet through its Tag.
                        UltraListViewItem item = new UltraListViewItem(newValue, new object[] { newValue });
                        item.Tag = this._enumUltraListView.SelectedItems[0].Tag;

                        this._enumUltraListView.Items.Remove(this._enumUltraListView.SelectedItems[0]);
                        this._enumUltraListView.Items.Insert(oldIndex, item);

                        // Reselects the replacement so a following edit or move acts on the same
                        // value.
                        this._enumUltraListView.SelectedItems.Clear();
                        this._enumUltraListView.SelectedItems.Add(item);
                        this._saveRequired = true;
                        this._enumChanged = true;
                    }
                }
            }
        }

        /// <summary>
        /// Appends a new enum value. It is added to the selected type's restriction facets and to
        /// the end of the list, so it is last in both. The duplicate check uses the same ordinal
        /// comparison as the edit handler.
        /// </summary>
        private void AddEnumUltraButtonultraButtonClick(object sender, EventArgs e) {
            string newItem = String.Empty;
            bool exitSelection = false;
            // The ConvertKeyFieldsToUpper node is read-only for every enum action in this form.
            if (this._categoryUltraTree.SelectedNodes[0].Text.Equals("ConvertKeyFieldsToUpper")) {
                MessageBox.Show(My.Resources.msg_KeyFieldsUpperCannotBeEdited, My.Resources.Title_Warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            // newItem starts empty, so the dialog opens blank.
            if (DialogResult.OK == QuestionDialog.ShowQuestionDialog(My.Resources.Title_Enum, My.Resources.msg_EnterNewEnum, ref newItem,_currentEnumMaxLength)) {
                //check for duplicate
                foreach (UltraListViewItem item in _enumUltraListView.Items)
                {
                    if (item.Value.Equals(newItem))
                    {
                        MessageBox.Show(My.Resources.msg_EnumValueExist, My.Resources.Title_Enum, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                        exitSelection = true;
                        break;
                    }
                }
                if(!exitSelection)
                {
                    // The new facet is shared by the schema and the list item, so later edits and
                    // moves act on both.
                    XmlSchemaEnumerationFacet facet = new XmlSchemaEnumerationFacet();
                    facet.Value = newItem;
                    ((this._categoryUltraTree.SelectedNodes[0].Tag as XmlSchemaSimpleType).Content as XmlSchemaSimpleTypeRestriction).Facets.Add(facet);

                    UltraListViewItem item = new UltraListViewItem(newItem, new object[] { newItem });
                    item.Tag = facet;
                    this._enumUltraListView.Items.Add(item);
                    this._saveRequired = true;
                    this._enumChanged = true;
                }
                
            }
        }

        /// <summary>
        /// Builds the enum file path from the format folder and name. For example, FormatName
        /// "Orders" gives "Orders-enum.xml" in FormatFolder. When that file exists, it is read into
        /// _enumSchema and one child node is added under the tree's "Enum" node for each simple
        /// type whose content is a restriction. When the file is missing, no nodes are added and
        /// _enumSchema is left as it was.
        /// </summary>
        private void LoadEnumNames() {
            _enumXmlPath = System.IO.Path.Combine(_edgeFormat.FormatFolder, _edgeFormat.FormatName + "-enum.xml");
            if (System.IO.File.Exists(_enumXmlPath)) {
                // A null XmlResolver stops the reader from fetching external resources referenced
                // by the file.
                XmlTextReader txtReader = new XmlTextReader(_enumXmlPath) { XmlResolver = null };
                // Because a handler is passed, schema errors go to ValidationCallback instead of
                // being thrown, and that handler ignores them.
                _enumSchema = XmlSchema.Read(txtReader, new ValidationEventHandler(ValidationCallback));
                txtReader.Close();
                foreach (XmlSchemaSimpleType enumName in _enumSchema.Items.OfType<XmlSchemaSimpleType>()) {
                    if (enumName.Content is XmlSchemaSimpleTypeRestriction) {
                        // The key is "Enum_" plus the type name and the text is the bare name. The
                        // Tag is the simple type itself, which the edit, add and move handlers
                        // cast back to reach its facets.
                        UltraTreeNode node = new UltraTreeNode("Enum_" + enumName.Name, enumName.Name);
                        node.Tag = enumName;
                        this._categoryUltraTree.Nodes["Enum"].Nodes.Add(node);
                    }
                }
            }
        }

        /// <summary>
        /// Empty on purpose of effect: any validation message raised while reading the enum schema
        /// is dropped.
        /// </summary>
        private static void ValidationCallback(object sender, ValidationEventArgs args) {
        }

        /// <summary>
        /// Moves the selected value one place down, in the list and in the restriction's Facets.
        /// The last item is excluded. Example: with A,B,C and A selected, index becomes 1, removing
        /// A gives B,C, and inserting at 1 gives B,A,C.
        /// </summary>
        private void ultraButton1_Click(object sender, EventArgs e) {
            if (this._categoryUltraTree.SelectedNodes[0].Text.Equals("ConvertKeyFieldsToUpper")) {
                MessageBox.Show(My.Resources.msg_KeyFieldsUpperCannotBeEdited, My.Resources.Title_Warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            if (this._enumUltraListView.SelectedItems.Count == 1 && this._enumUltraListView.SelectedItems[0].Index < this._enumUltraListView.Items.Count - 1) {
                // Facets is a separate collection from the list, so the facet's own position is
                // looked up there rather than reusing the list index.
                XmlSchemaSimpleTypeRestriction restriction = (this._categoryUltraTree.SelectedNodes[0].Tag as XmlSchemaSimpleType).Content as XmlSchemaSimpleTypeRestriction;

                int index = this._enumUltraListView.SelectedItems[0].Index + 1;
                UltraListViewItem item = this._enumUltraListView.SelectedItems[0];
                this._enumUltraListView.Items.Remove(item);
                this._enumUltraListView.Items.Insert(index, item);
                this._enumUltraListView.SelectedItems.Clear();
                this._enumUltraListView.SelectedItems.Add(item);

                XmlSchemaEnumerationFacet facet = item.Tag as XmlSchemaEnumerationFacet;
                // The position is taken before Remove, and after removal inserting at old+1 puts
                // the facet just after its former successor.
                index = restriction.Facets.IndexOf(facet) + 1;
                restriction.Facets.Remove(facet);
                restriction.Facets.Insert(index, facet);
                this._saveRequired = true;
                this._enumChanged = true;
            }
        }

        /// <summary>
        /// Mirror of the move-down handler. The first item is excluded. Example: with A,B,C and C
        /// selected, index becomes 1, removing C gives A,B, and inserting at 1 gives A,C,B.
        /// </summary>
        private void ultraButton2_Click(object sender, EventArgs e) {
            if (this._categoryUltraTree.SelectedNodes[0].Text.Equals("ConvertKeyFieldsToUpper")) {
                MessageBox.Show(My.Resources.msg_KeyFieldsUpperCannotBeEdited, My.Resources.Title_Warning, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            if (this._enumUltraListView.SelectedItems.Count == 1 && this._enumUltraListView.SelectedItems[0].Index > 0) {
                XmlSchemaSimpleTypeRestriction restriction = (this._categoryUltraTree.SelectedNodes[0].Tag as XmlSchemaSimpleType).Content as XmlSchemaSimpleTypeRestriction;

                int index = this._enumUltraListView.SelectedItems[0].Index - 1;
                UltraListViewItem item = this._enumUltraListView.SelectedItems[0];
                this._enumUltraListView.Items.Remove(item);
                this._enumUltraListView.Items.Insert(index, item);
                this._enumUltraListView.SelectedItems.Clear();
                this._enumUltraListView.SelectedItems.Add(item);

                XmlSchemaEnumerationFacet facet = item.Tag as XmlSchemaEnumerationFacet;
                // The index is taken before Remove, so inserting at old-1 puts the facet just
                // before its former predecessor.
                index = restriction.Facets.IndexOf(facet) - 1;
                restriction.Facets.Remove(facet);
                restriction.Facets.Insert(index, facet);
                this._saveRequired = true;
                this._enumChanged = true;
            }
        }

        /// <summary>
        /// Keeps the separator as a single "separator" attribute on the first list item's facet.
        /// First, every facet loses any attribute whose local name is "separator", compared
        /// case-insensitively; facets left with no other attributes get null. If the box is
        /// checked, a fresh attribute carrying the text box value is attached to the first facet
        /// and remembered in the text box Tag.
        /// </summary>
        private void _separatorUltraCheckEditor_CheckedChanged(object sender, EventArgs e) {
            // ignoreChangeEvents suppresses this handler while the form sets the controls itself,
            // so loading does not mark the config dirty.
            if (ignoreChangeEvents) return;
            // Dirty flags are raised only when an attribute was already attached, for example when
            // unchecking. A first check leaves them unset until the text changes.
            if (this._separatorUltraTextEditor.Tag != null) { this._enumChanged = true; this._saveRequired = true; }
            this._separatorUltraTextEditor.Enabled = this._separatorUltraCheckEditor.Checked;
            // Unchecking clears both the Tag and the text, so a later check starts with an empty
            // separator value.
            if (!this._separatorUltraTextEditor.Enabled) { this._separatorUltraTextEditor.Tag = null; this._separatorUltraTextEditor.Text = string.Empty; }
            // With no items there is no facet to hold the attribute, so only the control state
            // changes.
            if (this._enumUltraListView.Items.Count <= 0) return;
            XmlSchemaEnumerationFacet firstFacet = null;
            // The loop variable is reused for each item's facet, so stripping reaches every facet,
            // not only the first.
            foreach (UltraListViewItem item in this._enumUltraListView.Items) {
                firstFacet = item.Tag as XmlSchemaEnumerationFacet;
                if (firstFacet != null && firstFacet.UnhandledAttributes != null && firstFacet.UnhandledAttributes.Length > 0) {
                    List<XmlAttribute> attributes = firstFacet.UnhandledAttributes.ToList();
                    for (int i = attributes.Count - 1; i >= 0; i--) if (attributes[i].LocalName.ToLower().Equals("separator")) attributes.RemoveAt(i);
                    if (attributes.Count > 0)
                        firstFacet.UnhandledAttributes = attributes.ToArray();
                    else
                        firstFacet.UnhandledAttributes = null;
                }
            }
            if (this._separatorUltraTextEditor.Enabled) {
                firstFacet = this._enumUltraListView.Items[0].Tag as XmlSchemaEnumerationFacet;
                if (firstFacet != null) {
                    // A throwaway XmlDocument is used only as an attribute factory. The namespace
                    // is the same one extractEnumerations leaves out when collecting schema
                    // namespaces.
                    XmlAttribute attribute = new XmlDocument().CreateAttribute("edd", "separator", "http://www.syrera.com/support/edp/ff");
                    attribute.Value = this._separatorUltraTextEditor.Text;
                    // Storing the attribute in the Tag lets the ValueChanged handler update this
                    // same object, which the facet references.
                    this._separatorUltraTextEditor.Tag = attribute;
                    if (firstFacet.UnhandledAttributes == null)
                        firstFacet.UnhandledAttributes = new XmlAttribute[] { attribute };
                    else {
                        List<XmlAttribute> attributes = firstFacet.UnhandledAttributes.ToList();
                        attributes.Add(attribute);
                        firstFacet.UnhandledAttributes = attributes.ToArray();
                    }
                }
            }
        }

        /// <summary>
        /// Writes the text into the attached attribute object in place, so each keystroke reaches
        /// the facet without re-attaching. It only marks dirty when the Tag holds an XmlAttribute,
        /// that is, when the separator is enabled.
        /// </summary>
        private void _separatorUltraTextEditor_ValueChanged(object sender, EventArgs e) {
            if (ignoreChangeEvents) return;
            if (this._separatorUltraTextEditor.Tag != null && this._separatorUltraTextEditor.Tag is XmlAttribute) { (this._separatorUltraTextEditor.Tag as XmlAttribute).Value = this._separatorUltraTextEditor.Text; this._enumChanged = true; this._saveRequired = true; }
        }

        /// <summary>
        /// Appends the names of the CustomCaption enum to customCaptions on each call, on top of
        /// whatever the list already holds.
        /// </summary>
        private void initializeCaptionList() {
           // Add default captions from enumeration list and display in the field.
            customCaptions.AddRange(Enum.GetNames(typeof(CustomCaption)));
        }

        private void addToCaptionList(string s) {
            // Add custom caption to the list.
            customCaptions.Add(s);
        }

        /// <summary>
        /// Shows the caption panel. The two-column table is built only while the grid has no data
        /// source, so later calls keep the existing grid and its unsaved edits. Captions listed in
        /// the config come first, then enum names the config does not list, each with its current
        /// custom caption. Example: the config lists "Total" and the enum names are "Total" and
        /// "Date", giving rows Total then Date.
        /// </summary>
        private void DisplayCaptionSection() {
            List<string> userCaptions = new List<string>();
            _captionPanel.BringToFront();
            _captionPanel.Enabled = true;

            initializeCaptionList();
            userCaptions = Main.GetInstance().GetFormat().Config.GetListOfCaptions();

            if (ultraGrid2.DataSource==null) {
                DataTable table = new DataTable("Captions");
                table.Columns.Add(new DataColumn("Default", typeof(String)));
                table.Columns.Add(new DataColumn("Custom", typeof(String)));
                // The Default column is read-only, so only the custom caption can be edited and
                // column 0 stays a valid key on save.
                table.Columns[0].ReadOnly = true;
            
                // The table is bound before rows are added, and rows added afterwards still appear
                // because the grid is bound to the table object.
                ultraGrid2.DataSource = table;

                if (userCaptions.Count != 0)
                {
                    foreach (string userDefCaptions in userCaptions)
                        table.Rows.Add(new object[] { userDefCaptions, Main.GetInstance().GetFormat().Config.GetCustomCaption(userDefCaptions) });
                    foreach (string tempCaption in customCaptions)
                    {
                        if (!userCaptions.Contains(tempCaption))
                        {
                            // Add custom captions to be displayed next to the default caption, to the grid.
                            table.Rows.Add(new object[] { tempCaption, Main.GetInstance().GetFormat().Config.GetCustomCaption(tempCaption) });
                        }
                    }
                }
                else
                {
                    foreach (string tempCaption in customCaptions)
                        table.Rows.Add(new object[] { tempCaption, Main.GetInstance().GetFormat().Config.GetCustomCaption(tempCaption)});
                }
                // Widths are set only once the grid has produced a band for the bound table.
                if (ultraGrid2.DisplayLayout != null && ultraGrid2.DisplayLayout.Bands != null && ultraGrid2.DisplayLayout.Bands.Count > 0)
                    foreach (Infragistics.Win.UltraWinGrid.UltraGridColumn column in ultraGrid2.DisplayLayout.Bands[0].Columns)
                        column.Width = 200;
            }
        }

        /// <summary>
        /// Only disables the panel; the grid's table and its pending edits stay in place.
        /// </summary>
        private void CloseCaptionSection() {
            this._captionPanel.Enabled = false;
        }

        /// <summary>
        /// Sends each changed grid row to the config as a pair: the default name from column 0 and
        /// the custom text from column 1. GetChanges returns null when nothing changed, so that
        /// case skips the loop. AcceptChanges then resets row states so the same edits are not sent
        /// again. The config is accepted and saved even when the caption grid was never shown.
        /// </summary>
        private void SaveCaptionSection() {
            DataTable changedTable = null;
            if (ultraGrid2.DataSource != null) {
                if (ultraGrid2.DataSource is DataTable)
                    changedTable = (DataTable)ultraGrid2.DataSource;
                if (changedTable.GetChanges() != null)
                {
                    foreach(DataRow user in (ultraGrid2.DataSource as DataTable).GetChanges().Rows) {
                        _edgeFormat.Config.UpdateCaptionConfig(user[0] as string, user[1] as string);
                    }                        
                }
                changedTable.AcceptChanges();
            }
            _edgeFormat.Config.AcceptChanges();
            _edgeFormat.Config.Save();
        }              

        /// <summary>
        /// Offers to save pending edits first; answering No continues the import without saving
        /// them. If the merge succeeds, setting DialogResult closes the form when it is shown
        /// modally.
        /// </summary>
        private void importButton_Click(object sender, EventArgs e)
        {
            if (_saveRequired)
                {
                if (MessageBox.Show(My.Resources.msg_SaveBeforeMergingEnumFile, My.Resources.Title_Save,MessageBoxButtons.YesNo) == DialogResult.Yes)                
                    SaveConfig();
                }
            isMigrate = initializeEnumMerge(null);
            if(isMigrate)                    
                this.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Same save-then-act flow as the enum import, but it replaces the configuration through
        /// initializeConfigMerge.
        /// </summary>
        private void configReplace_Click(object sender, EventArgs e)
        {
            if (_saveRequired)
            {
                if (MessageBox.Show(My.Resources.msg_SaveBeforeOverwriteConfig, My.Resources.Title_Save, MessageBoxButtons.YesNo) == DialogResult.Yes)
                    SaveConfig();
            }
            isMigrate = initializeConfigMerge(null);
            if (isMigrate)
                this.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Offers a save, then runs the full migration whatever the answer; it does not change
        /// DialogResult.
        /// </summary>
        private void migrateAll_Click(object sender, EventArgs e)
        {
            if (_saveRequired)                
                {
                    if(MessageBox.Show(My.Resources.msg_SaveDataBeforeMigratingData, My.Resources.Title_Save, MessageBoxButtons.YesNo) == DialogResult.Yes)                
                        SaveConfig();
                }   
            migrateSettingsAndFormat();
        }

        /// <summary>
        /// A null filename means interactive use: the user confirms an overwrite warning, then
        /// picks a file. A non-null filename skips both prompts. Either way the file goes to
        /// SetupLoadEnum, and its result is returned. Cancelling either dialog returns false.
        /// </summary>
        private bool initializeEnumMerge(string enumFilename)
        {
            bool merged = false;
            string temp = null;

            // Both lists are cleared first so a repeated import does not merge entries left from
            // an earlier one.
            currentEnumerationList.Clear();
            oldEnumerationList.Clear();
            FolderBrowserDialog folderBrowserHostedDIalog = new FolderBrowserDialog();
            OpenFileDialog fileBrowserDialog = new OpenFileDialog();
            fileBrowserDialog.Filter = "Template files (*.xml)|*.xml|All files (*.*)|*.*";
            fileBrowserDialog.FilterIndex = 1;
            fileBrowserDialog.Title = My.Resources.msg_SelectEnumFileToMerge;
            
            if (enumFilename == null)
            {
                if (MessageBox.Show(My.Resources.msg_CurrentEnumWillBeOverwritten, My.Resources.Title_Warning, MessageBoxButtons.OKCancel) == DialogResult.OK)
                {
                    if (fileBrowserDialog.ShowDialog() == DialogResult.OK)
                    {
                        try
                        {
                            temp = fileBrowserDialog.FileName;
                        }
                        catch (Exception ex)
                        {
                            _Log.Error(ex.Message, ex);
                            MessageBox.Show(My.Resources.msg_UnableToReadFile, My.Resources.Title_Warning, MessageBoxButtons.OK);
                            return false;
                        }
                        merged = SetupLoadEnum(temp);
                    }
                }
            }
            else
            {
               merged = SetupLoadEnum(enumFilename);
            }            
            return merged;
        }

        /// <summary>
        /// Reads the imported file (enumString) into oldEnumerationList, then the current format's
        /// enum file into currentEnumerationList. The order matters because extractEnumerations
        /// clears schemaNames and schemaValues on each call. Afterwards they hold the schema
        /// attributes of the current file, which is read second.
        /// </summary>
        private void LoadEnumData()
        {
            XmlReader reader1 = null;
            XmlReader reader2 = null;
            Stream str = new FileStream(enumString, FileMode.Open, FileAccess.Read);
            reader1 = new XmlTextReader(str) { XmlResolver = null };
            extractEnumerations(reader1, oldEnumerationList);
            reader1.Close();
            str.Close();
            Stream sttr2 = new FileStream(_enumXmlPath, FileMode.Open, FileAccess.ReadWrite);
            reader2 = new XmlTextReader(sttr2) { XmlResolver = null };
            extractEnumerations(reader2, currentEnumerationList);
            reader2.Close();
            sttr2.Close();
        }

        /// <summary>
        /// Perform basic setup before trying to merge the ENUM config file.
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        private bool SetupLoadEnum(string fileName)
        {
            // Refreshes _edgeFormat and the target path before comparing, so the merge always
            // writes into the currently loaded format.
            bool Status = false;
            _edgeFormat = Main.GetInstance().GetFormat();
            _enumXmlPath = System.IO.Path.Combine(_edgeFormat.FormatFolder, _edgeFormat.FormatName + "-enum.xml");

            // formatComparer decides whether the file is an acceptable enum file. The checks that
            // follow compare the enumString field with the target path; they do not compare the
            // fileName argument.
            if (formatComparer(fileName, ConfigurationForm.ConfigSpecification.Enum))
            {
                // String.Equals is ordinal here, so the same path written with different casing
                // counts as a different file.
                if (!enumString.Equals(_enumXmlPath))
                {
                    // A matching file name in another folder merges without asking. Example:
                    // importing a backup "Orders-enum.xml" into a format whose file is also
                    // "Orders-enum.xml". A different name asks first. The load, merge and write
                    // steps must run in this order, because writeData overwrites the file that
                    // LoadEnumData reads.
                    if (Path.GetFileName(enumString).Equals(Path.GetFileName(_enumXmlPath)))
                    {
                        LoadEnumData();                                
                        mergeData();
                        writeData(_enumXmlPath);
                        Status = true;
                    }
                    else if(!(Path.GetFileName(enumString).Equals(Path.GetFileName(_enumXmlPath))))
                    {
                        if (MessageBox.Show(My.Resources.msg_FormatNotMatched, My.Resources.Title_Warning, MessageBoxButtons.YesNo) == DialogResult.Yes)
                        {
                            LoadEnumData();
                            mergeData();
                            writeData(_enumXmlPath);
                            Status = true;
                        }
                    }
                }
                else if (enumString.Equals(_enumXmlPath))
                {
                    // Importing the current enum file onto itself is refused.
                    MessageBox.Show(My.Resources.msg_EnumMergeFailed, My.Resources.Title_Warning, MessageBoxButtons.OK);
                    Status = false;
                }
            }
            else
            {
                MessageBox.Show(My.Resources.msg_InvalidFilename, My.Resources.Title_Warning, MessageBoxButtons.OK);
                Status = false;
            }
            return Status;
        }

        /// <summary>
        /// Mirrors initializeEnumMerge for configuration files. A null file prompts with an
        /// overwrite warning and a file dialog; a given file is checked directly. Files that
        /// formatComparer rejects produce a message naming the path. Otherwise the result of
        /// MigrateConfigFile is returned.
        /// </summary>
        private bool initializeConfigMerge(string file)
        {
            bool Status = false;
            if (file == null)
            { 
            OpenFileDialog fileBrowserDialog = new OpenFileDialog();
            fileBrowserDialog.Filter = "Template files (*.xml)|*.xml|All files (*.*)|*.*";
            fileBrowserDialog.FilterIndex = 1;
            fileBrowserDialog.Title = My.Resources.msg_SelectConfigFileToMerge;

            if (MessageBox.Show(My.Resources.msg_ConfigFileOverwritten, My.Resources.Title_Warning, MessageBoxButtons.OKCancel) == DialogResult.OK)
            {
                if (fileBrowserDialog.ShowDialog() == DialogResult.OK)
                {
                    String temp = null;
                    try
                    {
                        temp = fileBrowserDialog.FileName;
                    }
                    catch (Exception ex)
                    {
                        _Log.Error(ex.Message, ex);
                        MessageBox.Show(My.Resources.msg_UnableToReadFile, My.Resources.Title_Warning, MessageBoxButtons.OK);
                    }
                    if (formatComparer(temp, ConfigurationForm.ConfigSpecification.Config))
                    {
                        Status = MigrateConfigFile(temp);
                    }
                    else
                        MessageBox.Show(String.Format(My.Resources.msg_InvalidFileType, temp), My.Resources.Title_Warning, MessageBoxButtons.OK);
                }
            }
            }
            else
            {
                if (formatComparer(file, ConfigurationForm.ConfigSpecification.Config))
                {
                    Status = MigrateConfigFile(file);
                }
                else
                    MessageBox.Show(String.Format(My.Resources.msg_InvalidFileType, file), My.Resources.Title_Warning, MessageBoxButtons.OK);
            }
            return Status;
        }

        /// <summary>
        /// Walks an XSD with a forward-only reader and builds one EdgeEnum per xs:simpleType,
        /// appending it to the given list. Element names are matched including the literal "xs:"
        /// prefix, so elements written with another prefix are not recognised. Attribute values are
        /// read by position, not by name.
        /// </summary>
        private void extractEnumerations(System.Xml.XmlReader xmlReader, List<EdgeEnum> EnumerationList)
        {
            string name=null;
            string Separator = null;
            string Base=null;
            string maxLength=null;
            string details=null;
            List<string> enumNames=null;
            List<string> enumVals=null;
            EdgeEnum tempEdgeEnum=null;
            bool namespaces=false;
            string appinfo=null;

            // These shared lists are reset on every call, so they describe only the last file
            // read.
            schemaNames.Clear();
            schemaValues.Clear();

            if (xmlReader != null)
            {
                while (xmlReader.Read())
                {
                     // On the schema root, records each attribute whose value is neither the
                     // format's own namespace nor the XML Schema namespace. The namespaces flag
                     // limits this to the first root element.
                     if (xmlReader.NodeType == XmlNodeType.Element
                     && xmlReader.Name.Equals("xs:schema")
                     && xmlReader.HasAttributes)
                    {
                        xmlReader.MoveToElement();
                        while (xmlReader.MoveToNextAttribute() && !namespaces)
                        {
                            if (!xmlReader.Value.Equals("http://www.syrera.com/support/edp/ff") && !xmlReader.Value.Equals("http://www.w3.org/2001/XMLSchema"))
                            {
                                schemaNames.Add(xmlReader.Name);
                                schemaValues.Add(xmlReader.Value);
                            }
                        }
                        namespaces = true;
                    }
                    // Each simple type starts from cleared fields, so nothing from the previous
                    // type carries over.
                    if (xmlReader.NodeType == XmlNodeType.Element && xmlReader.Name.Equals("xs:simpleType"))
                    {
                        enumNames = new List<string>();
                        enumVals = new List<string>();
                        Separator = null;
                        Base = null;
                        maxLength = null;
                        name = null;
                        appinfo = null;
                        details = null;
                        // Takes the simpleType element's first attribute by position, whatever its
                        // name.
                        Separator = xmlReader.GetAttribute(0);
                        while (xmlReader.NodeType != XmlNodeType.EndElement)
                        {
                            xmlReader.Read();
                            // Inside the annotation, the documentation element's first attribute
                            // becomes the name. Any other node whose Value is longer than ten
                            // characters, such as the documentation text, overwrites details, so
                            // the last such node wins.
                            if (xmlReader.NodeType == XmlNodeType.Element && xmlReader.Name.Equals("xs:annotation"))
                            {
                                while (xmlReader.NodeType != XmlNodeType.EndElement)
                                {
                                    xmlReader.Read();
                                    if (xmlReader.NodeType == XmlNodeType.Element
                                       && xmlReader.Name.Equals("xs:documentation"))
                                    {
                                        name = xmlReader.GetAttribute(0);
                                    }
                                    else if (xmlReader.Value.Length > 10)
                                    {
                                        details = xmlReader.Value;
                                    }
                                    if (xmlReader.NodeType == XmlNodeType.Element
                                       && xmlReader.Name.Equals("xs:appinfo"))
                                    {
                                        // ReadInnerXml returns the appinfo content as markup and
                                        // moves the reader past the element's end.
                                        appinfo = xmlReader.ReadInnerXml();
                                    }
                                }
                                // Advances past the end tags that stopped the inner loop, so the
                                // next check can see the following element. How far this gets
                                // depends on the exact sequence of nodes in the file.
                                xmlReader.Read();
                                xmlReader.Read();
                                if (xmlReader.NodeType == XmlNodeType.EndElement)
                                    xmlReader.Read();
                            }
                            if (xmlReader.NodeType == XmlNodeType.Element && xmlReader.Name.Equals("xs:restriction"))
                            {
                                Base = xmlReader.GetAttribute(0);
                                // Self-closing enumeration and maxLength elements produce no
                                // EndElement node, so this loop runs until the restriction's
                                // closing tag.
                                while (xmlReader.NodeType != XmlNodeType.EndElement)
                                {
                                    xmlReader.Read();
                                    if (xmlReader.NodeType == XmlNodeType.Element && xmlReader.Name.Equals("xs:maxLength"))
                                        maxLength = xmlReader.GetAttribute(0);
                                    else if (xmlReader.NodeType == XmlNodeType.Element && xmlReader.Name.Equals("xs:enumeration") && xmlReader.HasAttributes)
                                    {
                                        // With two attributes, the first goes to enumVals and the
                                        // second to enumNames. With one attribute, enumVals gets
                                        // null and that attribute becomes the name. Either way the
                                        // two lists stay index-aligned.
                                        if (xmlReader.AttributeCount == 2)
                                        {
                                            enumVals.Add(xmlReader.GetAttribute(0));
                                            enumNames.Add(xmlReader.GetAttribute(1));
                                        }
                                        else
                                        {
                                            enumVals.Add(null);
                                            enumNames.Add(xmlReader.GetAttribute(0));
                                        }
                                    }
                                }
                            }
                        }
                        // details is not a constructor argument, so it is assigned after
                        // construction.
                        tempEdgeEnum = new EdgeEnum(name, Separator, Base, maxLength, enumNames, enumVals, appinfo);
                        tempEdgeEnum.details = details;
                        EnumerationList.Add(tempEdgeEnum);

                    }
                }
            }
        }
    }
}
