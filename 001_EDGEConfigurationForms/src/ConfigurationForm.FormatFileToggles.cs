/*
 * Handles the configuration form's enum-type creation, its EDP export section and two switches
 * that edit format files on disk: live data and uppercase key values. Execute drives one session.
 * SetEdits reads the current switch states from the format files into the checkboxes and records
 * them as defaults. ShowDialog runs the form. On OK, GetEdits rewrites only the switches whose
 * checkbox now differs from its default, keeping a backup copy of each rewritten file. The shared
 * flags _saveRequired, _enumChanged and _formatReloadRequired record what changed, and GetEdits
 * reopens the format when a reload is needed.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Schema;
using Infragistics.Shared;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinTree;
using SyreRa.EDGE;
using SyreRa.EDGE.Forms;
using SyreRa.Common;
using System.Drawing;
using SyreRa.EDGE.Helpers;
using SyreRa.EDP;
using System.Security.Cryptography;
using System.Text.RegularExpressions;
using log4net;

namespace EDGE_Configuration.Forms
{
    public partial class ConfigurationForm
        : Form, IPluginForm, IEdgeConfigTool
    {
        #region Events
        /// <summary>
        /// Prompts for an enum name and a maximum length, validates both, and adds a string simple
        /// type with a maxLength facet to _enumSchema and to the "Enum" branch of the category
        /// tree. Cancelling either prompt returns without changes.
        /// </summary>
        private void newButton_Click(object sender, EventArgs e)
        {
            Boolean ValidEntry = true;
            string name = string.Empty, value = string.Empty;
            // The trailing argument of each prompt is passed as 64 for the name and 0 for the
            // length; an empty length answer falls back to "64".
            if (DialogResult.OK == QuestionDialog.ShowQuestionDialog(My.Resources.Title_EnumName, My.Resources.msg_EnterNewEnumSectionName, ref name, 64))
            {
                if (DialogResult.OK == QuestionDialog.ShowQuestionDialog(My.Resources.Title_EnumSectionLength, My.Resources.msg_MaxValueLength, ref value, 0))
                {
                    if (value.Equals(string.Empty)) value = "64";
                }
                else return;
            }
            else return;
            // Every character of the length must be a digit, so "-5" or "1.5" is rejected with a
            // message and an early return. An empty value cannot reach this loop because it was
            // already replaced by "64".
            foreach (char c in value) 
            {
                if( c < '0' || c > '9') 
                {
                    ValidEntry = false;
                    MessageBox.Show(My.Resources.msg_EnumMustBeInt, My.Resources.Title_Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                else 
                {
                    ValidEntry = true;
                }
            }
            // Only digits remain here, so the value parses as a non-negative number; for example
            // "300" is rejected while "255" and "0" pass.
            if (Int32.Parse(value) > 255)
            {
                MessageBox.Show(My.Resources.msg_EnumMustBeInRange, My.Resources.Title_Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // The three name checks do not return, so a name such as "xml data" shows two error
            // messages before it is refused. The flag then blocks the schema update below.
            if (name.ToLower().StartsWith("xml"))
            {
                MessageBox.Show(My.Resources.msg_EnumCannotStartWithXml, My.Resources.Title_Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
                ValidEntry = false;
            }
            if (name.ToLower().Contains(" "))
            {
                MessageBox.Show(My.Resources.msg_EnumCannotContainSpaces, My.Resources.Title_Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
                ValidEntry = false;
            }
            if (!Regex.IsMatch(name, "^[a-zA-Z]"))
            {
                MessageBox.Show(My.Resources.msg_EnumMustStartWithChar, My.Resources.Title_Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
                ValidEntry = false;
            }

            if (ValidEntry && !value.Equals(string.Empty) && !name.Equals(string.Empty))
            {
                //setup simple type
                XmlSchemaSimpleType simpleType = new XmlSchemaSimpleType();
                // The new type restricts xs:string, so a length of "40" yields a type that accepts
                // strings of at most 40 characters under this name.
                simpleType.Name = name;


                //setup restriction
                XmlSchemaSimpleTypeRestriction restriction = new XmlSchemaSimpleTypeRestriction();
                restriction.BaseTypeName = new XmlQualifiedName("string", XmlSchema.Namespace);

                //setup facet
                XmlSchemaMaxLengthFacet maxLength = new XmlSchemaMaxLengthFacet();

                maxLength.Value = value;
                restriction.Facets.Add(maxLength);

                //add restriction to simple type
                simpleType.Content = restriction;

                //add simple type to schema
                _enumSchema.Items.Add(simpleType);

                //add node to tree
                UltraTreeNode newNode = new UltraTreeNode("Enum_" + simpleType.Name, simpleType.Name);
                // The tree node's Tag holds the schema object, and its key is "Enum_" plus the
                // name.
                newNode.Tag = simpleType;

                // The type is added to the schema before the tree. If the tree rejects the key
                // with an ArgumentException, which the code reports as an existing enum, the
                // schema entry is removed again so that schema and tree stay in step.
                try
                {
                    _categoryUltraTree.Nodes["Enum"].Nodes.Add(newNode);
                }
                catch (ArgumentException ex)
                {
                    _Log.Error(ex.Message, ex);
                    MessageBox.Show(My.Resources.msg_EnumExist, My.Resources.Title_Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    //remove simple type from schema
                    _enumSchema.Items.Remove(simpleType);
                    return;
                }

                // Both flags are set only after the tree add succeeds.
                _saveRequired = true;
                _enumChanged = true;
            }
        }

        /// <summary>
        /// Unlike the toggles applied in GetEdits, this setting is written and saved to the config
        /// as soon as the box changes.
        /// </summary>
        private void disableLocationsCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            _edgeFormat.Config.EdpExport_DisableLocationLoading = disableLocationsCheckBox.Checked;
            _edgeFormat.Config.Save();
         }

        /// <summary>
        /// Only disables the panel; it stays in the z-order and keeps its control values.
        /// </summary>
        void CloseEdpExportSection()
        {
            _edpexportPanel.Enabled = false;
        }

        /// <summary>
        /// Shows the EDP export panel and loads the disable-locations option from the format
        /// config.
        /// </summary>
        void DisplayEdpExportSection()
        {
            _edpexportPanel.BringToFront();
            _edpexportPanel.Enabled = true;

            // To disable this feature, the locations table must NOT have the edge_update_yn field.  If it has edge_update_yn, do not disable.
            if (!_edgeFormat.Edd.Tables[_edgeFormat.FormatInfo.GetLocationTableKey()].Columns.Contains("edge_update_yn"))
                disableLocationsCheckBox.Enabled = false;

            // Setting Checked to a different value raises CheckedChanged, which saves the config
            // again with the value just read.
            disableLocationsCheckBox.Checked = _edgeFormat.Config.EdpExport_DisableLocationLoading;
        }

        private void liveMode_selectedIndexChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Reports whether the live section of Plugins/Format.xsd is active. The first non-blank
        /// line after a "&lt;!--Live Begin--&gt;" marker decides: a comment opener means the
        /// section is commented out, so the result is false; any other text gives true. A file
        /// without the marker also gives true, while an unreadable stream gives false.
        /// </summary>
        private bool CheckLiveDataInFormat()
        {
            Uri myUri = new Uri(Path.Combine(_edgeFormat.FormatFolder, @"Plugins", "Format.xsd"));
            // The file is read through XmlEncryptedResolver rather than File IO, with the format's
            // Plugins folder passed to the resolver.
            var myResolver = new XmlEncryptedResolver(Path.GetDirectoryName(myUri.LocalPath));
            var stream = myResolver.GetEntity(myUri, string.Empty, typeof(Stream)) as Stream;
            if(stream == null) return false;
            var sr = new StreamReader(stream);
            string[] lines;
            // Splitting on both CR and LF with RemoveEmptyEntries drops every blank line, so line
            // positions differ from the file's own line numbers.
            lines = sr.ReadToEnd().Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            sr.Close();
            for(int i=0; i < lines.Length; i++)
            {
                if(lines[i].Contains("<!--Live Begin-->"))
                {
                    for (int j = i + 1; j < lines.Length; j++)
                    {
                        // For example, after ToggleLiveDateOnAndOff(false) the line following the
                        // marker is "<!--DO NOT DELETE THIS LINE", so this returns false.
                        if (lines[j].Contains("<!--"))
                            return false;
                        else if(!string.IsNullOrWhiteSpace(lines[j]))
                        {
                            return true;
                        }
                    }
                }
            }          
            return true;
        }

        /// <summary>
        /// Comments out, or uncomments, the live section of Plugins/Format.xsd by adding or
        /// removing the "DO NOT DELETE THIS LINE" comment-open and comment-close lines around the
        /// Begin and End markers. It then writes the file back after backing up the old copy to
        /// FormatBackup.xsd.
        /// </summary>
        private void ToggleLiveDateOnAndOff(bool On)
        {
            string pathToFormatBase = Path.Combine(_edgeFormat.FormatFolder, @"Plugins", "Format.xsd");
            string pathToFormatBackup = Path.Combine(_edgeFormat.FormatFolder, @"Plugins", "FormatBackup.xsd");
            List<string> lines = new List<string>();
            // Unlike CheckLiveDataInFormat, this reads the file directly as plain text lines,
            // blank lines included.
            lines = File.ReadAllLines(pathToFormatBase).ToList();
            if (On)
            {
                // Turning on removes every opener and closer line that follows a Begin marker,
                // which exposes the markup between the markers.
                for (int i = 0; i < lines.Count; i++)
                {
                    if (lines[i].Contains("<!--Live Begin-->"))
                    {
                        for (int j = i + 1; j < lines.Count; j++)
                        {
                            if (lines[j].Contains("<!--DO NOT DELETE THIS LINE"))
                                lines.RemoveAt(j);
                            else if (lines[j].Contains("DO NOT DELETE THIS LINE-->"))
                                lines.RemoveAt(j);
                        }
                    }
                }
            }
            else
            {
                for (int i = 0; i < lines.Count; i++)
                {
                    if (lines[i].Contains("<!--Live Begin-->"))
                    {
                        // The opener goes directly after the Begin marker; the next iteration sees
                        // this inserted line, which holds no marker, so nothing else is inserted.
                        lines.Insert(i + 1, "<!--DO NOT DELETE THIS LINE");
                    }
                    else if (lines[i].Contains("<!--Live End-->"))
                    {
                        // Inserting at i pushes the End marker to i+1. Without the extra increment
                        // the loop would meet the marker again and insert closers without end.
                        lines.Insert(i, "DO NOT DELETE THIS LINE-->");
                        i++; //to move passed the insert
                    }
                    
                }

            }
            //Create a backup of the original and write to file
            try
            {
                // Any old backup is replaced by a copy of the current file before that file is
                // deleted and rewritten. An IOException anywhere in this sequence is logged and
                // shown, and _formatReloadRequired is then left unchanged.
                if (File.Exists(pathToFormatBackup))
                {
                    File.Delete(pathToFormatBackup);
                    File.Copy(pathToFormatBase, pathToFormatBackup);
                }
                else
                {
                    File.Copy(pathToFormatBase, pathToFormatBackup);
                }
                File.Delete(pathToFormatBase);
                File.WriteAllLines(pathToFormatBase, lines.ToArray());
                _formatReloadRequired |= true;
            }
            catch (IOException ex)
            {
                _Log.Error(ex.Message, ex);
                MessageBox.Show(My.Resources.msg_UnableToSaveData, My.Resources.Title_Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }


        private void liveDataCheckBox_CheckedChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Sets the UppercaseKeyValues attribute in the format file to true or false and reorders
        /// the Y/N enumeration lines in the "-enum.xml" file to match. Each rewritten file keeps a
        /// backup copy. The enum file step runs for every extension, including ones that match
        /// neither case.
        /// </summary>
        private void ToggleUpperCaseKeyValues(bool On)
        {
            string formatFileName = Path.Combine(_edgeFormat.FormatFolder, _edgeFormat.FormatFileNameActual);
            string formatBackup = Path.Combine(_edgeFormat.FormatFolder, string.Format("{0}-backup",_edgeFormat.FormatFileNameActual));
            switch (Path.GetExtension(formatFileName).ToLower())
            {
                // Encrypted format: the whole decrypted text is edited with plain string
                // replacement, so every occurrence of the attribute flips, not only the first.
                case ".xse":
                    Stream stream = File.OpenRead(formatFileName);
                    string fileText = Encryption.DecryptString(stream);
                    stream.Close();
                    stream.Dispose();
                    if (On)
                    {
                        if (fileText.Contains("msprop:UppercaseKeyValues=\"false\""))
                            fileText = fileText.Replace("msprop:UppercaseKeyValues=\"false\"", "msprop:UppercaseKeyValues=\"true\"");
                    }
                    else 
                    {
                        if (fileText.Contains("msprop:UppercaseKeyValues=\"true\""))
                            fileText = fileText.Replace("msprop:UppercaseKeyValues=\"true\"", "msprop:UppercaseKeyValues=\"false\"");
                    }
                    //write the new txt to the format file.
                    MemoryStream memStream = new MemoryStream();
                    // The Flush pushes the text into memStream, and resetting Position to 0 lets
                    // EncryptStream read it from the start; without them the encrypted output
                    // would be empty or truncated.
                    StreamWriter sw = new StreamWriter(memStream);//write file then encrypt and save
                    sw.Write(fileText);
                    sw.Flush();
                    memStream.Position = 0;
                    stream = Encryption.EncryptStream(memStream);
                    try
                    {
                        File.Delete(formatFileName);
                        FileStream fileStream = File.Create(formatFileName);
                        stream.CopyTo(fileStream);
                        stream.Close();
                        stream.Dispose();
                        fileStream.Close();
                        fileStream.Dispose();
                        // In this branch the backup is copied from the newly written file, not
                        // from the one it replaced.
                        if (File.Exists(formatBackup))
                        {
                            File.Delete(formatBackup);
                        }
                        File.Copy(formatFileName, formatBackup);
                        _formatReloadRequired |= true;
                    }
                    catch (IOException ex)
                    {
                        _Log.Error(ex.Message, ex);
                        MessageBox.Show(My.Resources.msg_UnableToSaveData, My.Resources.Title_Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                    break;
                // Plain format: only the first 20 lines are searched for the element named after
                // the format. The attribute is flipped if present, or else inserted right after
                // the name, so for a format named Foo the line becomes '<xs:element name="Foo"
                // msprop:UppercaseKeyValues="true"'.
                case ".xsd":
                    List<string> lines = new List<string>();
                    lines = File.ReadAllLines(formatFileName).ToList();
                    if (!File.Exists(formatFileName)) { return; }//shouldn't happen but be safe
                    for (int i = 0; i < 20; i++)
                    {
                        if (lines[i].Contains(string.Format("<xs:element name=\"{0}\"", _edgeFormat.FormatName)))
                        {
                            if (On)
                            {
                                if (lines[i].Contains("msprop:UppercaseKeyValues"))
                                {
                                    if (lines[i].Contains("msprop:UppercaseKeyValues=\"false\""))
                                        lines[i] = lines[i].Replace("msprop:UppercaseKeyValues=\"false\"", "msprop:UppercaseKeyValues=\"true\"");
                                }
                                else
                                {
                                    lines[i] = lines[i].Replace(string.Format("<xs:element name=\"{0}\"", _edgeFormat.FormatName), string.Format("<xs:element name=\"{0}\" msprop:UppercaseKeyValues=\"true\"", _edgeFormat.FormatName));
                                }

                                break;
                            }
                            else 
                            {
                                if (lines[i].Contains("msprop:UppercaseKeyValues"))
                                {
                                    if (lines[i].Contains("msprop:UppercaseKeyValues=\"true\""))
                                        lines[i] = lines[i].Replace("msprop:UppercaseKeyValues=\"true\"", "msprop:UppercaseKeyValues=\"false\"");
                                }
                                else
                                {
                                    lines[i] = lines[i].Replace(string.Format("<xs:element name=\"{0}\"", _edgeFormat.FormatName), string.Format("<xs:element name=\"{0}\" msprop:UppercaseKeyValues=\"false\"", _edgeFormat.FormatName));
                                }

                                break;
                            }
                        }
                    }
                    //Create a backup of the original and write to file
                    try
                    {
                        // As with the live-data toggle, the previous file is copied to the backup
                        // before being deleted and rewritten.
                        if (File.Exists(formatBackup))
                        {
                            File.Delete(formatBackup);
                            File.Copy(formatFileName, formatBackup);
                        }
                        else
                        {
                            File.Copy(formatFileName, formatBackup);
                        }
                        File.Delete(formatFileName);
                        File.WriteAllLines(formatFileName, lines.ToArray());
                        _formatReloadRequired |= true;
                    }
                    catch (IOException ex)
                    {
                        _Log.Error(ex.Message, ex);
                        MessageBox.Show(My.Resources.msg_UnableToSaveData, My.Resources.Title_Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }

                    break;
            }

            // The enum file is named after FormatName, not FormatFileNameActual, and it is read
            // with no existence check.
            string fileName = Path.Combine(_edgeFormat.FormatFolder, _edgeFormat.FormatName + "-enum.xml");
            List<string> LinesEnum = new List<string>();
            LinesEnum = File.ReadAllLines(fileName).ToList();
            int indexContain = 0, enumIndexY = 0, enumIndexN = 0;
            bool containsKeys = false;

            // Scanning starts once a line mentions ConvertKeyFieldsToUpper. After that, a
            // maxLength line must appear before Y and N enumeration lines are recorded, and the
            // scan stops once both are found. Index 0 stands for "not found", which is safe
            // because these lines cannot be the first line.
            for (int j = 0; j < LinesEnum.Count; j++)
            {
                if (LinesEnum[j].Contains("ConvertKeyFieldsToUpper"))
                {
                    containsKeys = true;
                }
                    
                if (LinesEnum[j].Contains("<xs:maxLength value=") && containsKeys)
                    indexContain = j;

                if (LinesEnum[j].Contains("<xs:enumeration value=") && containsKeys && indexContain > 0)
                {
                    if (LinesEnum[j].Contains("<xs:enumeration value=\"Y\" />"))
                        enumIndexY = j;
                    else if (LinesEnum[j].Contains("<xs:enumeration value=\"N\" />"))
                        enumIndexN = j;
                }

                if (enumIndexN > 0 && enumIndexY > 0)
                    break;
            }

            if (On && enumIndexN > 0 && enumIndexY > 0 && enumIndexN < enumIndexY)
                Swap(LinesEnum, enumIndexN, enumIndexY);
            else if (!On && enumIndexN > 0 && enumIndexY > 0 && enumIndexY < enumIndexN) 
                Swap(LinesEnum, enumIndexN, enumIndexY);

            
            // The enum backup uses the ".xmlbak" extension beside the enum file, and a successful
            // write also sets _enumChanged so the enum data is treated as modified.
            string backUp = Path.Combine(_edgeFormat.FormatFolder, _edgeFormat.FormatName + "-enum.xmlbak");

            try
            {
                if (File.Exists(backUp))
                {
                    File.Delete(backUp);
                    File.Copy(fileName, backUp);
                }
                else
                {
                    File.Copy(fileName, backUp);
                }
                File.Delete(fileName);
                
                File.WriteAllLines(fileName, LinesEnum.ToArray());
                this._formatReloadRequired |= true;
                this._enumChanged |= true;
            }
            catch (IOException ex)
            {
                _Log.Error(ex.Message, ex);
                MessageBox.Show(My.Resources.msg_UnableToSaveData, My.Resources.Title_Error, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Exchanges two list entries in place; string.Copy gives each slot a new string instance
        /// with the same text.
        /// </summary>
        public static void Swap(List<string>  list, int indexA, int indexB)
        {
            string temp = string.Copy(list[indexA]);
            list[indexA] = string.Copy(list[indexB]);
            list[indexB] = string.Copy(temp);
        }
        /// <summary>
        /// Reads the current UppercaseKeyValues setting from the active format file. It returns
        /// false when the file is missing, has another extension, or has no such attribute.
        /// </summary>
        private bool CheckUpperCaseKeyValue()
        {
            string path = Path.Combine(_edgeFormat.FormatFolder, _edgeFormat.FormatFileNameActual);
            List<string> lines = new List<string>();
            bool udpatedLines = false;
            if (!File.Exists(path)) return false;

            ///if the format file is an xml(.xsd/.xse) format then read the true/false upper case key value
            switch (Path.GetExtension(path).ToLower())
            {
                case ".xse":
                    //read the file in as text and decrypt it.
                    Stream stream = File.OpenRead(path);
                    string fileText = Encryption.DecryptString(stream);
                    if (fileText.Contains("UppercaseKeyValues"))
                    {
                        //we don't want to look through the whole file just part of it
                        int startPoint = fileText.IndexOf("UppercaseKeyValues=");
                        // Takes 28 characters starting at the first "UppercaseKeyValues=", which
                        // is room for the name plus a quoted "false". For example,
                        // 'UppercaseKeyValues="true" m' contains "true", so the result is true.
                        string needed = fileText.Substring(startPoint, 28);
                        if (needed.ToLower().Contains("true"))
                            udpatedLines = true;
                        else if (needed.ToLower().Contains("false"))
                            udpatedLines = false;
                    }
                    stream.Close();
                    stream.Dispose();
                    break;
                // Plain format: searches the first 20 lines for the format's element and splits
                // that line on spaces. The token holding the attribute gives true only if it
                // contains "true". The break leaves only the token loop, so a later matching line
                // in the 20 could override the result.
                case ".xsd":
                    lines = File.ReadAllLines(path).ToList();
                    ///loop through the lines until we find the one that has a "formatName" declaration. Check for an uppercase key value and then return it. 
                    for (int i = 0; i < 20; i++)
                    {
                        if (lines[i].Contains(string.Format("<xs:element name=\"{0}\"", _edgeFormat.FormatName)))
                        {
                            string[] test = lines[i].Split(' ');
                            for (int ii = 0; ii < test.Count(); ii++)
                            {
                                if (test[ii].Contains("UppercaseKeyValues"))
                                {
                                    if (test[ii].Contains("true"))
                                    {
                                        udpatedLines = true;
                                        break;
                                    }
                                    else 
                                    {
                                        udpatedLines = false;
                                        break;
                                    }
                                }
                                
                            }
                        }
                    }
                    break;
            }

            return udpatedLines;
        }

        private void edpOptionsButton_Click(object sender, EventArgs e)
        {
            Main.GetInstance().GetEdpOptions().ShowDialog();
        }

        #endregion

        #region Methods
        /// <summary>
        /// Prepares the form before it is shown. It reads both toggle states into their checkboxes
        /// and records them as defaults, then refuses to open, via _failLoad and Close, when no
        /// format is open, the format is zipped, or the EDD has unsaved changes.
        /// </summary>
        private void SetEdits()
        {
            _edgeFormat = Main.GetInstance().GetFormat();
            // Short-circuiting skips both file checks when no format is open; the boxes are then
            // simply unchecked before the refusal below.
            bool testLiveData = _edgeFormat != null && CheckLiveDataInFormat();
            bool testUpperCaseKeyValue = _edgeFormat != null && CheckUpperCaseKeyValue();
            if (testLiveData)
            {
                liveDataCheckBox.Checked = true;
            }
            else 
            {
                liveDataCheckBox.Checked = false;
            }
            // These defaults are what GetEdits compares against, so only toggles the user actually
            // changed get written.
            liveDatadefaultChecked = liveDataCheckBox.Checked;
            if (testUpperCaseKeyValue)
            {
                upperCaseKeyValuesCheckBox.Checked = true;
            }
            else
            {
                upperCaseKeyValuesCheckBox.Checked = false;
            }
            upperCaseKeyValueDefaultChecked = upperCaseKeyValuesCheckBox.Checked;

            if (_edgeFormat == null)
            {
                MessageBox.Show(My.Resources.msg_FormatMustOpenForConfig);
                _failLoad = true;
                Close();
                return;
            }
            if (_edgeFormat.FormatZip)
            {
                MessageBox.Show(My.Resources.msg_UnableToEditIfFormatZip);
                _failLoad = true;
                Close();
                return;
            }

            if (_edgeFormat.Edd.HasChanges() || _edgeFormat.ForceSave)
            {
                MessageBox.Show(My.Resources.msg_MustSaveEddBeforeConfig);
                _failLoad = true;
                Close();
                return;
            }
            // A separate EddFormatDefinition is loaded from the EDD file and Rvf for this session;
            // GetEdits disposes it.
            _eddFormat = new EddFormatDefinition();
            _eddFormat.Load(_edgeFormat.Edd.Filename, _edgeFormat.Rvf);
            DisplayForm();
            WindowState = FormWindowState.Maximized;
        }

        /// <summary>
        /// Applies the session's results after OK. It writes each toggle whose checkbox differs
        /// from its recorded default, then reopens the format if anything was ever saved or a file
        /// rewrite flagged a reload.
        /// </summary>
        private void GetEdits()
        {

            // _eddFormat is released first and set to null, so GetEdits must not run twice for one
            // SetEdits.
            _eddFormat.Dispose();
            _eddFormat = null;
            if (liveDataCheckBox.Checked != liveDatadefaultChecked) 
            {
                if (liveDataCheckBox.Checked)
                    ToggleLiveDateOnAndOff(true);
                else if(!liveDataCheckBox.Checked)
                    ToggleLiveDateOnAndOff(false);
            }
            if (upperCaseKeyValuesCheckBox.Checked != upperCaseKeyValueDefaultChecked)///if its different from default, change it
            {
                if (upperCaseKeyValuesCheckBox.Checked)
                    ToggleUpperCaseKeyValues(true);
                else if(!upperCaseKeyValuesCheckBox.Checked)
                    ToggleUpperCaseKeyValues(false);
            }
           
            if (_hasEverSaved || _formatReloadRequired)
            {
                // The wait cursor covers the reopen, which is when the rewritten format and enum
                // files are loaded again.
                Cursor = Cursors.AppStarting;
                Main.GetInstance().ReopenFormat(true, false);
                Cursor = Cursors.Arrow;
            }
        }
        #endregion

        #region Properties
        #endregion

        #region IPluginForm Members

        /// <summary>
        /// Plugin entry point for one full session. A cancelled dialog skips GetEdits, so no toggle
        /// file is written on cancel, although settings saved directly by handlers remain.
        /// </summary>
        public bool Execute()
        {
            SetEdits();
            // A refused load has already closed (and disposed) the form.
            if (_failLoad) return false;
            // isMigrate is reset before the dialog so that only actions during this session can
            // trigger the extra ReopenFormat after GetEdits.
            isMigrate = false;
            bool ret = (ShowDialog() == DialogResult.OK);

            if (ret)
            {
                GetEdits();
                if (isMigrate)
                    this.ReopenFormat();
            }

            return ret;
        }

        /// <summary>
        /// Name shown for this plugin, taken from the resources.
        /// </summary>
        public string GetName()
        {
            return My.Resources.EDGEConfiguration;
        }

        /// <summary>
        /// Icon image shown for this plugin, taken from the resources.
        /// </summary>
        public System.Drawing.Image GetImage()
        {
            return My.Resources.Settings32;
        }

        #endregion

        #region IEdgeConfigTool Members

        /// <summary>
        /// The mainForm argument is not used, and the session's OK/cancel result is discarded.
        /// </summary>
        public void Show(ref Main mainForm)
        {
            Execute();
        }

        #endregion

        #region IPluginForm Members
        public void Handler_AfterFormatOpened(object sender, EventArgsFormat e)
        {
        }
        #endregion

        #region IPluginForm Members
        public void Handler_BeforeEddOpened(object sender, EventArgsEdd e)
        {
        }
        #endregion

        #region IPluginForm Members
        public void Handler_AfterEddOpened(object sender, EventArgsEdd e)
        {
        }

        #endregion

        private void panel1_Paint(object sender, PaintEventArgs e)
        {
        }
        private void ultraCombo2_InitializeLayout(object sender, InitializeLayoutEventArgs e)
        {

        }

        /// <summary>
        /// Pushes the dynamic enum settings from the filter controls into the format for the simple
        /// type stored in the filter editor's Tag, then marks the schema as needing a save. When
        /// ignoreChangeEvents is set, nothing is written.
        /// </summary>
        private void UpdateDynamicEnumValues()
        {
            if (ignoreChangeEvents) return;

            XmlSchemaSimpleType s = ultraTextEditor_selectFilter.Tag as XmlSchemaSimpleType;
            
            _edgeFormat.SetDynamicEnumParams(
                s,
                ultraCombo_filterTable.Text,
                ultraCombo_filterField.Text,
                ultraCombo_filterField2.Text,
                ultraTextEditor_selectFilter.Text);

            _saveRequired = true;
            _enumChanged = true;
        }

        /// <summary>
        /// Opens the select builder with the current table, fields and filter. Only if it returns
        /// true does the built filter replace the editor text and get stored.
        /// </summary>
        private void buildFilter_Click(object sender, EventArgs e)
        {
            if (SelectBuilderForm.Execute(
                ultraTextEditor_selectFilter.Text,
                ultraCombo_filterTable.Text,
                ultraCombo_filterField.Text,
                ultraCombo_filterField2.Text,
                _edgeFormat))
            {
                ultraTextEditor_selectFilter.Text = SelectBuilderForm.SelectFilter;
                UpdateDynamicEnumValues();
            }

        }

        /// <summary>
        /// Any field text change enables the filter builder button, even while ignoreChangeEvents
        /// is set; only the write is guarded.
        /// </summary>
        private void ultraCombo_filterField_TextChanged(object sender, EventArgs e)
        {
            ultraButton_buildFilter.Enabled = true;
            UpdateDynamicEnumValues();
        }

        /// <summary>
        /// Refills both field combos from the DataTable behind the chosen table row, passing an
        /// empty string as the selection for each.
        /// </summary>
        private void ultraCombo_filterTable_TextChanged(object sender, EventArgs e)
        {
            if (ignoreChangeEvents) return;

            updateEnumFieldCombo(
                (DataTable)((UltraCombo)sender).SelectedRow.ListObject,
                ultraCombo_filterField, string.Empty);
            updateEnumFieldCombo(
                (DataTable)((UltraCombo)sender).SelectedRow.ListObject,
                ultraCombo_filterField2, string.Empty);
        }

        /// <summary>
        /// Typing a filter by hand stores it the same way as the builder does.
        /// </summary>
        private void ultraTextEditor_selectFilter_TextChanged(object sender, EventArgs e)
        {
            if (ignoreChangeEvents) return;
            UpdateDynamicEnumValues();
        }
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The designer's components container is disposed only on an explicit dispose, not
            // from a finalizer.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
  }
}
