/*
 * Migrates a previous EDGE installation into the current one. The user picks the old folder, and
 * its settings file is copied to settings.xml next to the running executable and upgraded step by
 * step up to version 6.5. EDP option XML files and RVF files are copied across, and the old
 * format's enum and config files are then merged in. Settings and config files carry a numeric
 * version attribute on their root element; GetVersionNumber reads it (0 when absent), and each 6.x
 * step runs only for older files and then stamps its own version. Enumerations are combined in two
 * shared lists, currentEnumerationList and oldEnumerationList: mergeData merges them and writeData
 * writes the result to the enum schema file, then reloads the Enum tree.
 */
using SyreRa.EDGE;
using SyreRa.EDGE.Extra.Helpers;
using SyreRa.EDGE.Helpers;
using Infragistics.Win.UltraWinTree;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using log4net;
using System.Text.RegularExpressions;
using EDGE_Configuration.Forms;

namespace EDGE_Configuration.Forms
{
    public partial class ConfigurationForm : Form, IPluginForm, IEdgeConfigTool
    {

        /// <summary>
        /// Folds oldEnumerationList into currentEnumerationList, matching entries by nameElement
        /// and marking each matched old entry as merged so the final loop can append the rest. The
        /// values and seperator lists of an entry are parallel, so every insert or swap on one is
        /// repeated on the other.
        /// </summary>
        public void mergeData()
        {
            // Only this enumeration gets its old "DIP" value lower-cased before comparison, so an
            // old "DIP" matches a current "dip".
            string key = "dip_or_elevation";
            // Insert position in the current values list; it advances once per old value, whether
            // that value was inserted or already present.
            int c = 0;

            for (int i = 0; i < currentEnumerationList.Count; i++)
            {
                for (int j = 0; j < oldEnumerationList.Count; j++)
                {
                    if (currentEnumerationList[i].nameElement == oldEnumerationList[j].nameElement)
                    {
                        // Set before the branch, so any matched entry is never appended again by
                        // the final loop, whichever merge branch runs.
                        oldEnumerationList[j].merged = true;
                        // Entries sourced from "EDGE Settings" are merged value by value. Any
                        // other source makes the current entry adopt the old entry's definition
                        // outright.
                        if (currentEnumerationList[i].source != null && currentEnumerationList[i].source.Equals("EDGE Settings"))
                        {
                            if (oldEnumerationList[j].nameElement == key && oldEnumerationList[j].values.Contains("DIP"))
                            {
                                // Replaces only the first "DIP" occurrence, found by IndexOf.
                                oldEnumerationList[j].values[oldEnumerationList[j].values.IndexOf("DIP")] = oldEnumerationList[j].values[oldEnumerationList[j].values.IndexOf("DIP")].ToString().ToLower();
                            }
                            // Example: current [A,B,C], old [B,D]. k=0: B exists at 1, so it is
                            // swapped to position 0, giving [B,A,C], c=1. k=1: D is new and is
                            // inserted at 1, giving [B,D,A,C], c=2. Old values come first in their
                            // old order, and values only in the current list follow.
                            for (int k = 0; k < oldEnumerationList[j].values.Count; k++)
                            {
                                if (!(currentEnumerationList[i].values).Contains(oldEnumerationList[j].values[k]))
                                {
                                    // The separator is inserted at the same index before c is
                                    // incremented, keeping both lists aligned.
                                    currentEnumerationList[i].values.Insert(c, oldEnumerationList[j].values[k]);
                                    currentEnumerationList[i].seperator.Insert(c++, oldEnumerationList[j].seperator[k]);
                                }
                                else
                                {
                                    // Only the first old value is moved; later matching values
                                    // stay where they are and just advance c.
                                    if (k == 0)
                                    {
                                        int check;
                                        String temp;
                                        // The index of the existing copy; it is swapped with slot
                                        // 0 so the old first value becomes first.
                                        check = currentEnumerationList[i].values.IndexOf(oldEnumerationList[j].values[k]);
                                        temp = currentEnumerationList[i].values[k];
                                        currentEnumerationList[i].values[k] = oldEnumerationList[j].values[k];
                                        currentEnumerationList[i].values[check] = temp;
                                        // Separators are swapped with the same two indices so each
                                        // value keeps its own separator.
                                        temp = currentEnumerationList[i].seperator[k];
                                        currentEnumerationList[i].seperator[k] = currentEnumerationList[i].seperator[check];
                                        currentEnumerationList[i].seperator[check] = temp;
                                    }
                                    c++;
                                }
                            }
                            // Resetting c here readies it for the next current entry; the break
                            // stops after the first old entry with the same name.
                            c = 0;
                            break;
                        }
                        else
                        {
                            // Assigns the old lists themselves, so the current and old entries
                            // share the same values and seperator list objects from here on.
                            currentEnumerationList[i].values = oldEnumerationList[j].values;
                            currentEnumerationList[i].seperator = oldEnumerationList[j].seperator;
                            currentEnumerationList[i].baseElement = oldEnumerationList[j].baseElement;
                            currentEnumerationList[i].length = oldEnumerationList[j].length;
                            break;
                        }

                    }
                }
            }
            // Old entries whose name has no match in the current list are added at the end as new
            // EdgeEnum objects.
            for (int j = 0; j < oldEnumerationList.Count; j++)
            {
                if (oldEnumerationList[j].merged == false)
                {
                    EdgeEnum newEnumElement = new EdgeEnum(oldEnumerationList[j].source, oldEnumerationList[j].nameElement, oldEnumerationList[j].baseElement, oldEnumerationList[j].length, oldEnumerationList[j].values, oldEnumerationList[j].seperator, oldEnumerationList[j].appInfo);
                    currentEnumerationList.Add(newEnumElement);
                }
            }

        }

        /// <summary>
        /// Rewrites the enum schema at _enumXmlPath from currentEnumerationList. The fileName
        /// parameter is not read; the target is always _enumXmlPath.
        /// </summary>
        private void writeData(string fileName)
        {
            String schema = "xs";
            String annotation = "annotation";
            String document = "documentation";
            String simType = "simpleType";
            string restrictions = "restriction";
            string lengthElement = "maxLength";
            string enumElement = "enumeration";
            String appInfo = "appinfo";

            // Index into schemaValues, kept in step with schemaNames in the loop below.
            int c = 0;

            // The existing file is backed up with an ".old" suffix before it is deleted and
            // recreated.
            FileHelpers.CreateBackupFile(Path.GetFullPath(_enumXmlPath), ".old");
            File.Delete(_enumXmlPath);

            FileStream fs = new FileStream(_enumXmlPath, FileMode.Create, FileAccess.ReadWrite);
            // The UTF8Encoding constructed here emits a byte order mark.
            XmlTextWriter w = new XmlTextWriter(fs, new UTF8Encoding());

            w.Formatting = Formatting.Indented;
            w.WriteStartDocument();

            // Root attributes must be written right after the start element, before any child
            // element, or the writer raises an exception.
            w.WriteStartElement(schema, "schema", "123");
            foreach (string schemaEle in schemaNames)
            {
                // schemaNames and schemaValues are treated as parallel arrays; schemaValues needs
                // at least as many items as schemaNames.
                w.WriteAttributeString(schemaEle, schemaValues[c++]);
            }
            // These declarations bind the "xs" and "edd" prefixes used by the element and
            // separator attributes below.
            w.WriteAttributeString("xmlns", "xs", null, "http://www.w3.org/2001/XMLSchema");
            w.WriteAttributeString("xmlns", "edd", null, "http://www.syrera.com/support/edp/ff");

            foreach (EdgeEnum simType_element in currentEnumerationList)
            {
                // The simpleType element is opened only when the entry has a name; its end element
                // is matched further down by the same test.
                if (simType_element.nameElement != null)
                {
                    w.WriteStartElement(schema, simType, null);
                    w.WriteAttributeString("name", simType_element.nameElement);
                }
                // The annotation wraps the documentation (source plus details) and the appinfo
                // block, whichever of them are present.
                if (simType_element.source != null || simType_element.appInfo != null)
                {
                    w.WriteStartElement(schema, annotation, null);
                    if (simType_element.source != null)
                    {
                        w.WriteStartElement(schema, document, null);
                        w.WriteAttributeString("source", simType_element.source);
                        w.WriteValue(simType_element.details);
                        w.WriteEndElement();
                    }
                    if (simType_element.appInfo != null)
                    {
                        w.WriteStartElement(schema, appInfo, null);
                        // appInfo is written raw, so it must already be well-formed XML markup.
                        w.WriteRaw(simType_element.appInfo);
                        w.WriteEndElement();
                    }
                    w.WriteEndElement();
                }
                // The restriction element stays open so the maxLength and enumeration children
                // nest inside it.
                if (simType_element.baseElement != null)
                {
                    w.WriteStartElement(schema, restrictions, null);
                    w.WriteAttributeString("base", simType_element.baseElement);
                }
                if (simType_element.length != null)
                {
                    w.WriteStartElement(schema, lengthElement, null);
                    w.WriteAttributeString("value", simType_element.length);
                    w.WriteEndElement();
                }
                // Each value becomes one enumeration element; seperator[j] must exist for every
                // value index, and a null separator omits the attribute.
                for (int j = 0; j < simType_element.values.Count; j++)
                {
                    w.WriteStartElement(schema, enumElement, null);
                    if (simType_element.seperator[j] != null)
                    {
                        w.WriteAttributeString("edd", "separator", null, simType_element.seperator[j]);
                    }
                    w.WriteAttributeString("value", simType_element.values[j]);
                    w.WriteEndElement();
                }
                // The writer closes the innermost open element first, so these two calls close the
                // restriction and then the simpleType, whichever test fires first.
                if (simType_element.nameElement != null)
                {
                    w.WriteEndElement();
                }
                if (simType_element.baseElement != null)
                {
                    w.WriteEndElement();
                }
            }
            // Closes the schema root; then the writer and stream are closed to flush the file
            // before the tree reload reads it.
            w.WriteEndElement();
            w.WriteEndDocument();
            w.Close();
            fs.Close();
            MessageBox.Show(EDGE_Configuration.My.Resources.msg_EnumMergeSuccess ,EDGE_Configuration.My.Resources.Title_Notice, MessageBoxButtons.OK);
            // Clears and reloads the Enum category nodes so the tree shows the merged names.
            _categoryUltraTree.Nodes["Enum"].Nodes.Clear();
            LoadEnumNames();
        }

        /// <summary>
        /// Selects the kind of file sought: the search pattern in folderTraverser and the name
        /// check in formatComparer.
        /// </summary>
        private enum ConfigSpecification { Config, Enum, Settings };

        /// <summary>
        /// Checks a user-picked file name against the expected naming for its kind and, on a match,
        /// stores the path in enumString or configString. Settings never matches, so it always
        /// returns false.
        /// </summary>
        private bool formatComparer(string selectedPath, ConfigSpecification type)
        {
            bool config = false;
            bool enumeration = false;
            // Requires a hyphen before "enum.xml", which is stricter than the "*enum.xml" search
            // pattern. "EDGE-enum.xml" passes both, while "myenum.xml" is found by the search but
            // rejected here.
            Regex enumFormat = new Regex(@".*\-enum\.xml");
            Regex configFormat = new Regex(@".*_Config\.xml");

            if (type.Equals(ConfigSpecification.Enum) && enumFormat.IsMatch(Path.GetFileName(selectedPath)))
            {
                enumString = selectedPath;
                config = true;
            }

            else if (type.Equals(ConfigSpecification.Config) && configFormat.IsMatch(Path.GetFileName(selectedPath)))
            {
                configString = selectedPath;
                enumeration = true;
            }

            // True when either kind matched; the two flags only say which branch ran.
            return config | enumeration;

        }

        /// <summary>
        /// Replaces the current format's config file with the old one at folderPath (a file path),
        /// then runs the config version upgrades. It returns true only if the copy and every needed
        /// upgrade succeed.
        /// </summary>
        public bool MigrateConfigFile(string folderPath)
        {
            // The target is always <FormatFolder>\<FormatName>_Config.xml for the currently loaded
            // format.
            string currentConfigFile = Path.Combine(_edgeFormat.FormatFolder, _edgeFormat.FormatName + "_Config.xml");
            string oldConfigFilename = folderPath;
            bool success = false;

            // Choosing the current file itself is refused: the else branch reports a failure and
            // success stays false.
            if (!oldConfigFilename.Equals(currentConfigFile))
            {
                // Same file name in another folder: the copy proceeds without asking.
                if (Path.GetFileName(oldConfigFilename).Equals(Path.GetFileName(currentConfigFile)))
                {
                    FileHelpers.CreateBackupFile(currentConfigFile, ".old");  //Creates a backup old file for the config file

                    if (File.Exists(currentConfigFile))
                        File.Delete(currentConfigFile);
                    File.Copy(oldConfigFilename, currentConfigFile);
                    success = true;
                }
                else if (!Path.GetFileName(oldConfigFilename).Equals(Path.GetFileName(currentConfigFile)))
                {
                    // Different file name: the copy happens only if the user confirms the
                    // mismatch.
                    if (MessageBox.Show(EDGE_Configuration.My.Resources.msg_FormatNotMatched, EDGE_Configuration.My.Resources.Title_Warning, MessageBoxButtons.YesNo) == DialogResult.Yes)
                    {
                        // Any previous ".old" copy is removed first, because File.Copy without
                        // overwrite throws when the target exists.
                        if (File.Exists(currentConfigFile + ".old"))
                            File.Delete(currentConfigFile + ".old");

                        File.Copy(currentConfigFile, currentConfigFile + ".old");

                        if (File.Exists(currentConfigFile))
                            File.Delete(currentConfigFile);
                        File.Copy(oldConfigFilename, currentConfigFile);
                        success = true;
                    }
                }
            }
            else if (oldConfigFilename.Equals(currentConfigFile))
            {
                MessageBox.Show(EDGE_Configuration.My.Resources.msg_ConfigMergeFailed, EDGE_Configuration.My.Resources.Title_Notice,  MessageBoxButtons.OK);
            }

            // Read after the copy, so this is the version of the file now in place. A missing or
            // unreadable attribute gives 0, so every upgrade runs.
            var configVersion = GetVersionNumber(currentConfigFile);
            if (success)
            {
                try
                {
                    // Example: version 6.3 runs the 6.4 step and then the 6.6 step, while version
                    // 6.5 runs only the 6.6 step.
                    if (configVersion < 6.4)
                    {
                        success = success && MigrateConfigFile6_4(currentConfigFile);
                        // Set by hand so the 6.6 check below sees the upgraded version without
                        // re-reading the file.
                        configVersion = 6.4;
                    }
                }
                catch (Exception ex)
                {
                    _Log.Error(ex.Message, ex);
                    success = false;
                }
            }

            if (success)
            {
                try // config 6.6 update
                {
                    if (configVersion < 6.6)
                    {
                        // The && skips the call if an earlier step already failed.
                        success = success && MigrateConfigFile6_6(currentConfigFile);
                    }
                }
                catch(Exception ex)
                {
                    _Log.Error(ex.Message, ex);
                    success = false;
                }
            }
            if (success)
            {
                MessageBox.Show(EDGE_Configuration.My.Resources.msg_ConfigMergeSuccess, EDGE_Configuration.My.Resources.Title_Notice, MessageBoxButtons.OK);
            }

            return success;
        }

        /// <summary>
        /// Stamps version 6.6 on the config file's root and saves it, returning false on any
        /// exception after logging it.
        /// </summary>
        private bool MigrateConfigFile6_6(string configXmlPath)
        {
            bool success = true;
            try
            {
                var doc = new XmlDocument();
                doc.Load(configXmlPath);
                var docEle = doc.DocumentElement;
                XmlAttribute settingsAttr = null;
                if (doc.Attributes == null)
                {
                    settingsAttr = doc.CreateAttribute("version");
                    doc.DocumentElement.Attributes.Append(settingsAttr);
                }
                settingsAttr.Value = "6.6";
                doc.Save(configXmlPath);
            }
            catch (Exception ex)
            {
                _Log.Error(ex.Message, ex);
                success = false;
            }

            return success;
        }



        /// <summary>
        /// Replaces the contents of the new EDP folder with the old folder's top-level .xml files.
        /// The new folder is created if needed, and every file already in it is deleted first,
        /// including non-XML ones. Errors are logged only, and the success message is skipped.
        /// </summary>
        private void MigrateEdpOptions(string oldEdpOptionsPath, string newEdpOptionsPath)
        {

            try
            {
                var oldDir = new DirectoryInfo(oldEdpOptionsPath);
                // A missing source folder returns before anything in the destination is touched.
                if (!oldDir.Exists) return; // Folder doesn't exist

                var newDir = new DirectoryInfo(newEdpOptionsPath);
                if (!Directory.Exists(newEdpOptionsPath))
                {
                    Directory.CreateDirectory(newEdpOptionsPath);
                }

                FileInfo[] files = oldDir.GetFiles();
                FileInfo[] files2 = newDir.GetFiles();

                // Runs before the copy so that files absent from the old installation do not
                // survive in the new folder.
                foreach (FileInfo fileToDelete in files2)
                {
                    fileToDelete.Delete();
                }
                foreach (FileInfo fi in files)
                {
                    string newFullFilename = Path.Combine(newEdpOptionsPath, fi.Name);
                    // The extension is compared in lower case, so ".XML" is copied too; subfolders
                    // are not descended into.
                    if (fi.Extension.ToLower().Equals(".xml"))
                    {
                        fi.CopyTo(newFullFilename, true);
                    }
                }
                MessageBox.Show("EDP options migrate successful.", "Success");
            }
            catch (Exception ex)
            {
                _Log.Error(ex.Message, ex);
            }
        }
        /// <summary>
        /// Copies top-level .rvf files from the old format folder into the current one and
        /// overwrites same-named files. Each destination file gets a ".bak" backup first. A missing
        /// source folder is a silent no-op, and errors are only logged.
        /// </summary>
        private void CopyRvfFiles(string RvfSource, string RvfDest)
        {

            try
            {
                var oldDir = new DirectoryInfo(RvfSource);
                if (!oldDir.Exists) return; // Folder doesn't exist

                DirectoryInfo[] dirs = oldDir.GetDirectories();
                if (!Directory.Exists(RvfDest))
                {
                    Directory.CreateDirectory(RvfDest);
                }

                FileInfo[] files = oldDir.GetFiles();

                foreach (FileInfo fi in files)
                {
                    string newFullFilename = Path.Combine(RvfDest, fi.Name);
                    if (fi.Extension.ToLower().Equals(".rvf"))
                    {
                        // The backup must come before CopyTo, since the copy overwrites the
                        // destination.
                        FileHelpers.CreateBackupFile(newFullFilename, ".bak");
                        fi.CopyTo(newFullFilename, true);
                    }
                }
            }

            catch (Exception ex)
            {
                _Log.Error(ex.Message, ex);
            }
        }



        /// <summary>
        /// Copies the chosen settings file over settings.xml beside the entry assembly, then
        /// applies each upgrade step its original version needs. Steps are chained with &amp;&amp;,
        /// so after a failure the later steps are skipped.
        /// </summary>
        private bool MigrateSettingsFile(string settingsFilename)
        {
            // The version and old format name come from the source file before the copy overwrites
            // the target.
            var originalVersion = GetVersionNumber(settingsFilename);
            var success = true;

            string currentSettingsFile = "settings.xml";
            string pathString = Path.Combine(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location), currentSettingsFile);
            // Runs outside the try block, so a source file that cannot be loaded throws to the
            // caller instead of returning false.
            var oldFormatName = GetOldFormatName(settingsFilename);

            try
            {
                FileHelpers.CreateBackupFile(pathString, ".old");   //Creates a back up old file for the settings file
                // When the user picked the target file itself, the copy is skipped and the file is
                // upgraded in place.
                if (!settingsFilename.Equals(pathString))
                    File.Copy(settingsFilename, pathString, true);

                // Example: version 6.2 runs the 6.3, 6.4 and 6.5 steps; a file with no version
                // attribute reads as 0 and also runs all three.
                if (originalVersion < 6.3) success = success && MigrateSettingsFile6_3(pathString);
                if (originalVersion < 6.4) success = success && MigrateSettingsFile6_4(pathString, oldFormatName);

                if (originalVersion < 6.5)
                {
                    success = success && MigrateSettingsFile6_5(pathString);
                    // The namespace text replacement runs whenever the original version is below
                    // 6.5, whatever the 6.5 step returned. It rewrites every occurrence in the raw
                    // file text.
                    var fileString = File.ReadAllText(pathString);
                    fileString = fileString.Replace("EDGE.CustomForms", "SyreRa.EDGE.BaseForms");
                    File.WriteAllText(pathString, fileString);
                }
            }
            catch (Exception ex)
            {
                _Log.Error(ex.Message, ex);
                success = false;
            }

            return success;
        }

        /// <summary>
        /// Returns the root element's version attribute as a number, or 0 when the file cannot be
        /// loaded or the attribute is missing or not numeric.
        /// </summary>
        private double GetVersionNumber(string settingsFilename)
        {
            try
            {
                var doc = new XmlDocument();
                doc.Load(settingsFilename);
                var versionAttr = doc.DocumentElement.GetAttributeNode("version");
                // The version is parsed with the invariant culture, so "6.4" reads as 6.4 in
                // every culture.
                return double.Parse(versionAttr.Value, System.Globalization.CultureInfo.InvariantCulture);
            }
            catch (Exception ex)
            {
                _Log.Error(ex.Message, ex);
                // A missing attribute gives a null node, whose dereference lands here as well, so
                // "no version" and "unreadable" both read as 0.
                return 0;
            }
        }

        /// <summary>
        /// Decides which settings file to migrate and runs MigrateSettingsFile. Once a file has
        /// been handed over it returns true, whatever that call returns. It returns false only when
        /// the user declines or cancels.
        /// </summary>
        private bool MigrateSettings(string settingsFilename)
        {
            String previousFormatFolderSelected = "";

            OpenFileDialog templateSelectDlg = new OpenFileDialog();
            templateSelectDlg.Filter = "Template files (*.xml)|*.xml|All files (*.*)|*.*";
            templateSelectDlg.FilterIndex = 1;
            templateSelectDlg.Title = EDGE_Configuration.My.Resources.msg_SelectSettingsFile;
            templateSelectDlg.Multiselect = false;

            // An empty string is folderTraverser's "no settings file found" result. The user may
            // go on and pick one by hand, which is handled as null below.
            if (settingsFilename != null && settingsFilename.Equals(String.Empty))
            {
                DialogResult settingsResult = MessageBox.Show(EDGE_Configuration.My.Resources.msg_SettingsNotFound, EDGE_Configuration.My.Resources.Title_Warning, MessageBoxButtons.YesNo);
                settingsFilename = null;
                if (settingsResult != DialogResult.Yes)
                {
                    return false;
                }
            }
            // A null here comes from the branch above, or from folderTraverser failing to read the
            // folder or getting no valid pick among several files. In each case the user is warned
            // and asked to choose the file.
            if (settingsFilename == null)
            {
                DialogResult response = MessageBox.Show(EDGE_Configuration.My.Resources.msg_SettingsOverwritten, EDGE_Configuration.My.Resources.Title_Warning, MessageBoxButtons.OKCancel);
                if (response == DialogResult.OK)
                {
                    if (templateSelectDlg.ShowDialog() == DialogResult.OK)
                    {
                        previousFormatFolderSelected = templateSelectDlg.FileName;
                        MigrateSettingsFile(previousFormatFolderSelected);
                    }
                    else
                    {
                        return false;
                    }
                }
                else
                {
                    return false;
                }
            }
            else
            {
                // A path found by folderTraverser is migrated without a further prompt.
                MigrateSettingsFile(settingsFilename);
            }

            return true;
        }

        /// <summary>
        /// Upgrades settings to 6.4: it renames tabs in FormatTabOrder values and replaces the old
        /// format name in node ids with the current one. It also removes the EDGEFormatFile node
        /// and stamps version 6.4. Errors are logged and shown, and false is returned.
        /// </summary>
        private bool MigrateSettingsFile6_4(string settingsFilename, string oldFormatName)
        {
            // The new name is taken from the format currently loaded in the main form.
            var newFormatName = SyreRa.EDGE.Forms.Main.GetInstance().GetFormat().FormatName;
            try
            {
                var doc = new XmlDocument();
                doc.Load(settingsFilename);

                // Both spellings, "Syrera" and "SyreRa", are queried so that files using
                // either casing are handled.
                var tabOrderChanges = doc.DocumentElement.SelectNodes("//Syrera.EDGE.Forms.Main/Node[contains(@id,'FormatTabOrder')]|//SyreRa.EDGE.Forms.Main/Node[contains(@id,'FormatTabOrder')]");
                if (tabOrderChanges.Count > 0)
                {
                    UpdateTabNamesInFormatNode(tabOrderChanges, listChangedTabNames6_4());
                }

                // Ids are rewritten only when the old name is known and differs. Only nodes whose
                // id contains "<oldName>|" are selected, so the name must be followed by a pipe.
                if (oldFormatName != null && !oldFormatName.Equals(newFormatName))
                {
                    var tabOrderNodesToFix = doc.DocumentElement.SelectNodes("//Node[contains(@id, '" + oldFormatName + "|')]");
                    if (tabOrderNodesToFix.Count > 0)
                    {
                        UpdateFormatNameInNodes(tabOrderNodesToFix, newFormatName, oldFormatName);
                    }
                }

                // The settings file must no longer name a format file.
                RemoveFormatFileNode(doc.DocumentElement);

                // update version number to 6.4
                var root = doc.DocumentElement;
                // An existing version attribute is reused; one is created only if absent.
                var settingsAttr = root.Attributes["version"];
                if (settingsAttr == null)
                {
                    settingsAttr = doc.CreateAttribute("version");
                    doc.DocumentElement.Attributes.Append(settingsAttr);
                }
                settingsAttr.Value = "6.4";
                doc.Save(settingsFilename);
                return true;


            }
            catch (Exception ex)
            {
                _Log.Error(ex.Message, ex);
                MessageBoxHelper.ShowError(EDGE_Configuration.My.Resources.msg_Migrate64Failed + ex.Message);
            }

            return false;
        }

        /// <summary>
        /// Upgrades settings to 6.3 by removing the EDGEFormatFile node and stamping version 6.3.
        /// On success and on failure it shows a message box as well as returning the result.
        /// </summary>
        private bool MigrateSettingsFile6_3(string filename)
        {
                try
                {
                    var doc = new XmlDocument();
                    doc.Load(filename);

                    RemoveFormatFileNode(doc.DocumentElement);

                    // update version number to 6.3
                    var root = doc.DocumentElement;
                    // A new attribute is always created; appending it replaces any existing
                    // attribute of the same name.
                    var settingsAttr = doc.CreateAttribute("version");
                    settingsAttr.Value = "6.3";
                    root.Attributes.Append(settingsAttr);

                    doc.Save(filename);

                    MessageBox.Show(EDGE_Configuration.My.Resources.msg_SettingsMigrateSuccess, EDGE_Configuration.My.Resources.Title_Notice, MessageBoxButtons.OK);
                    return true;
                }
                catch (Exception ex)
                {
                    _Log.Error(ex.Message, ex);
                    MessageBox.Show(EDGE_Configuration.My.Resources.msg_Migrate63Failed + ex.Message, EDGE_Configuration.My.Resources.Title_Notice, MessageBoxButtons.OK, MessageBoxIcon.Stop);
                }

                return false;
        }

        /// <summary>
        /// Upgrades settings to 6.5 by applying the same tab-name map used for 6.4 to the
        /// FormatTabOrder values. It also removes the EDGEFormatFile node and stamps version 6.5.
        /// Failures are logged only.
        /// </summary>
        private bool MigrateSettingsFile6_5(string settingsFilename)
        {
            try
            {
                var doc = new XmlDocument();
                doc.Load(settingsFilename);

                var tabOrderChanges = doc.DocumentElement.SelectNodes("//Syrera.EDGE.Forms.Main/Node[contains(@id,'FormatTabOrder')]|//SyreRa.EDGE.Forms.Main/Node[contains(@id,'FormatTabOrder')]");
                if (tabOrderChanges.Count > 0)
                {
                    UpdateTabNamesInFormatNode(tabOrderChanges, listChangedTabNames6_4());
                }

                RemoveFormatFileNode(doc.DocumentElement);

                // update version number to 6.5
                var root = doc.DocumentElement;
                var settingsAttr = root.Attributes["version"];
                if (settingsAttr == null)
                {
                    settingsAttr = doc.CreateAttribute("version");
                    doc.DocumentElement.Attributes.Append(settingsAttr);
                }
                settingsAttr.Value = "6.5";
                doc.Save(settingsFilename);

                return true;
            }
            catch (Exception ex)
            {
                _Log.Error(ex.Message, ex);
            }

            return false;

        }

        /// <summary>
        /// Removes the first EDGEFormatFile node under either casing of the Main section. A path
        /// starting with "//" searches the whole document, not only below xmlElement.
        /// </summary>
        private void RemoveFormatFileNode(XmlElement xmlElement)
        {
            var formatFile = xmlElement.SelectNodes("//Syrera.EDGE.Forms.Main/Node[@id='EDGEFormatFile']|//SyreRa.EDGE.Forms.Main/Node[@id='EDGEFormatFile']");
            if (formatFile.Count>0) formatFile[0].ParentNode.RemoveChild(formatFile[0]);
        }

        /// <summary>
        /// Upgrades a config file to 6.4 by renaming or adding ITab entries from the 6.4 tab-name
        /// map. The file is saved even after an exception in the loop, so partial changes are kept
        /// with the version already set. A load failure before the try block throws to the caller.
        /// </summary>
        private bool MigrateConfigFile6_4(string configFile)
        {
            bool success = true;

            var doc = new XmlDocument();
            doc.Load(configFile);
            var docEle = doc.DocumentElement;
            // Appending this attribute replaces any existing version attribute on the root.
            var settingsAttr = doc.CreateAttribute("version");
            settingsAttr.Value = "6.4";
            docEle.Attributes.Append(settingsAttr);

            var tabNamesToChange = listChangedTabNames6_4();

            try
            {
                foreach (KeyValuePair<string, string> kp in tabNamesToChange)
                {

                    // Looks up ITab entries whose name text equals the old name and the new name
                    // exactly.
                    var otxtOld = doc.DocumentElement.SelectNodes("//ITab/name[text()='" + kp.Key + "']");
                    var otxtNew = doc.DocumentElement.SelectNodes("//ITab/name[text()='" + kp.Value + "']");
                    // When an old-named tab exists, only the first match is renamed to the new
                    // name.
                    if (otxtOld.Count > 0)
                    {
                        if (!otxtOld[0].InnerText.Equals(kp.Value))
                        {
                            otxtOld[0].InnerText = kp.Value;
                        }
                    }
                    else if (otxtNew.Count <= 0)
                    {
                        XmlElement ITabElement = doc.DocumentElement["ITab"];
                        ITabElement = doc.CreateElement("ITab");
                        doc.DocumentElement.AppendChild(ITabElement);

                        XmlElement ITabElementName = doc.CreateElement("name");
                        XmlElement ITabElementCaption = doc.CreateElement("caption");
                        XmlElement ITabElementVisible = doc.CreateElement("visible");

                        XmlText theCaptionText = doc.CreateTextNode(kp.Value.ToString());
                        XmlText theNameText = doc.CreateTextNode(kp.Key.ToString());
                        // The visible flag is written in lower case so it reads as "true" or
                        // "false".
                        XmlText theVisibleText = doc.CreateTextNode(_edgeFormat.Config.GetTabAvaliablility(kp.Value).ToString().ToLower());

                        ITabElement.AppendChild(ITabElementName);
                        ITabElement.AppendChild(ITabElementCaption);
                        ITabElement.AppendChild(ITabElementVisible);

                        ITabElementName.AppendChild(theCaptionText);
                        ITabElementCaption.AppendChild(theNameText);
                        ITabElementVisible.AppendChild(theVisibleText);

                        // Keeps the in-memory config of the loaded format in step with the ITab
                        // just added to the file.
                        _edgeFormat.Config.UpdateTabConfig(kp.Value, kp.Key, _edgeFormat.Config.GetFormTitleCaption(kp.Value.ToString()),
                            _edgeFormat.Config.GetTabAvaliablility(kp.Value), _edgeFormat.Config.GetTabHoleTypes(kp.Value));
                    }
                }

            }
            catch (Exception ex)
            {
                _Log.Error(ex.Message, ex);
                success = false;
                MessageBoxHelper.ShowError(EDGE_Configuration.My.Resources.msg_Migrate64Failed + ex.Message);
            }

            doc.Save(configFile);
            return success;
        }

        /// <summary>
        /// Runs the whole migration from an old EDGE folder chosen by the user: settings, then EDP
        /// options and RVF files, then the enum and config merges. The format merges run only if
        /// the settings step reports success and the user confirms.
        /// </summary>
        public void migrateSettingsAndFormat()
        {
            String selectedPreviousFormatPath = "";
            string enumFile = null;
            string configFile = null;
            string oldSettingsFile = null;
            bool migratedSettingsMade = false;
            bool hideform = false;

            // With no format loaded, SetEdits runs first and the form is flagged so ReopenFormat
            // is called at the end.
            if (_edgeFormat == null)
            {
                SetEdits();
                hideform = true;
            }


            FolderBrowserDialog settingsDialog = new FolderBrowserDialog();
            settingsDialog.Description = "Select EDGE folder";
           
            if (settingsDialog.ShowDialog() == DialogResult.OK)
            {
                selectedPreviousFormatPath = settingsDialog.SelectedPath;
                // May return a path, an empty string (no file found) or null; MigrateSettings
                // handles each case.
                oldSettingsFile = folderTraverser(selectedPreviousFormatPath, ConfigSpecification.Settings);

                migratedSettingsMade = MigrateSettings(oldSettingsFile);
                
                //Migrate EDGE formats EDP options if presents
                if (System.IO.Directory.Exists(Path.Combine(selectedPreviousFormatPath, "Formats\\EDP")))
                {
                    MigrateEdpOptions(Path.Combine(selectedPreviousFormatPath, "Formats\\EDP"), Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "EDP"));
                }
                else if (System.IO.Directory.Exists(Path.Combine(selectedPreviousFormatPath, "EDP")))
                {
                    MigrateEdpOptions(Path.Combine(selectedPreviousFormatPath, "EDP"), Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "EDP"));
                }

                // Refreshed after the settings migration so the RVF copy below uses the current
                // format's name and folder.
                _edgeFormat = SyreRa.EDGE.Forms.Main.GetInstance().GetFormat();

                // RVF files come from <old folder>\Formats\<current format name>.
                CopyRvfFiles(Path.Combine(selectedPreviousFormatPath, "Formats", _edgeFormat.FormatName), Path.Combine(_edgeFormat.FormatFolder));

                if (migratedSettingsMade)
                {
                    if (DialogResult.Yes == MessageBox.Show(EDGE_Configuration.My.Resources.msg_ConfirmMigrate, EDGE_Configuration.My.Resources.Title_SettingsMigration, MessageBoxButtons.YesNo, MessageBoxIcon.Question))
                    {
                        //Ask if they are in the same directory
                        if (MessageBox.Show(EDGE_Configuration.My.Resources.msg_ConfirmMigrateSameDirectory, EDGE_Configuration.My.Resources.Title_SettingsMigration, MessageBoxButtons.YesNo) == DialogResult.Yes)
                        {
                            //Uses EDGE as format
                            string format = @"Formats\EDGE";
                            // The merge then searches <old folder>\Formats\EDGE for the config and
                            // enum files.
                            string formatFolder = Path.Combine(selectedPreviousFormatPath, format);
                            configFile = folderTraverser(formatFolder, ConfigSpecification.Config);
                            enumFile = folderTraverser(formatFolder, ConfigSpecification.Enum);

                        }
                        else
                        {
                            //Separate Folder Dialog for Format old path
                            FolderBrowserDialog formatFolderDialog = new FolderBrowserDialog();
                            formatFolderDialog.Description = EDGE_Configuration.My.Resources.msg_SelectFormatFolder;

                            if (formatFolderDialog.ShowDialog() == DialogResult.OK)
                            {
                                string path = formatFolderDialog.SelectedPath;
                                configFile = folderTraverser(path, ConfigSpecification.Config);
                                enumFile = folderTraverser(path, ConfigSpecification.Enum);
                            }
                            else
                            {
                                // Cancelling the folder choice reopens the format and ends the
                                // migration, whether or not hideform is set.
                                ReopenFormat();
                                return;
                            }

                        }

                        // The enum and config merges each have their own try block, so a failure
                        // in one does not prevent the other.
                        if (enumFile != null && !enumFile.Equals(String.Empty))
                        {
                            try
                            {
                                initializeEnumMerge(enumFile);
                            }
                            catch (Exception ex)
                            {
                                _Log.Error(ex.Message, ex);
                                MessageBox.Show(String.Format(EDGE_Configuration.My.Resources.msg_EnumMigrateFailed + ": " + ex.Message, enumFile));
                            }
                        }
                        else
                        {
                            MessageBox.Show(EDGE_Configuration.My.Resources.msg_EnumFileNotFound);
                        }
                        if (configFile != null && !configFile.Equals(String.Empty))
                        {
                            try
                            {
                                initializeConfigMerge(configFile);
                            }
                            catch (Exception ex)
                            {
                                _Log.Error(ex.Message, ex);
                                // The message is formatted with the config path; the exception
                                // text is logged but not shown.
                                MessageBox.Show(String.Format(EDGE_Configuration.My.Resources.msg_ConfigMigrateFailed, configFile));
                            }
                        }
                        else
                        {
                            MessageBox.Show(EDGE_Configuration.My.Resources.msg_ConfigFileNotFound);
                        }
                        DialogResult = DialogResult.OK;     // tell main to reload formats
                        // Refreshes the current user in the main form after the migration.
                        SyreRa.EDGE.Forms.Main.GetInstance().RefreshCurrentUser();
                        // Records that a migration has run.
                        isMigrate = true;
                        if (hideform) ReopenFormat();
                    } // if yes to open format
                } // if migrated settings made

            } // if yes to open settings
        }

        /// <summary>
        /// Finds the single file of the requested kind in folderPath (no subfolders). It returns
        /// its full path, an empty string when none is found, and null when the folder cannot be
        /// read. When several match, the user picks one and a pick failing formatComparer also
        /// gives null.
        /// </summary>
        private string folderTraverser(string folderPath, ConfigSpecification specification)
        {
            DirectoryInfo oldFormatDir = new DirectoryInfo(folderPath);
            string fileFormat = "";
            string filename = null;
            if (specification == ConfigSpecification.Config)
            {
                // Example: "EDGE_Config.xml" matches this pattern, and a "Backup_Config.xml"
                // beside it would trigger the pick dialog.
                fileFormat = "*Config.xml";
            }
            if (specification == ConfigSpecification.Enum)
            {
                fileFormat = "*enum.xml";
            }
            if (specification == ConfigSpecification.Settings)
            {
                fileFormat = "*settings.xml";
            }

            FileInfo[] files = null;
            try
            {
                files = oldFormatDir.GetFiles(fileFormat);

            }
            catch (Exception ex) {
                _Log.Error(ex.Message, ex);
                // Null here, unlike the empty string for "none found", lets callers tell a read
                // failure from an empty folder.
                return null; }

            if (files.Length > 1)
            {
                MessageBox.Show(EDGE_Configuration.My.Resources.msg_MoreThan1TypeFileFound,
                    EDGE_Configuration.My.Resources.Title_Warning, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                OpenFileDialog templateSelectDlg = new OpenFileDialog();
                templateSelectDlg.Filter = "Template files (*.xml)|*.xml|All files (*.*)|*.*";
                templateSelectDlg.FilterIndex = 1;
                templateSelectDlg.Title = String.Format(EDGE_Configuration.My.Resources.msg_SelectAFile, specification.ToString());
                templateSelectDlg.Multiselect = false;
                templateSelectDlg.InitialDirectory = folderPath;
                if (templateSelectDlg.ShowDialog() == DialogResult.OK)
                {
                    // For Settings formatComparer always returns false, so a pick among several
                    // settings files leaves filename null.
                    if (formatComparer(templateSelectDlg.FileName, specification))
                        filename = templateSelectDlg.FileName;
                }
            }
            else if (files.Length == 1)
            {
                filename = files[0].FullName;
            }
            else
            {
                filename = String.Empty;
            }
            return filename;

        }
        /// <summary>
        /// Rewrites each node's pipe-separated id, replacing every segment equal to oldFormatName
        /// with formatName. Example: id "Old|MRURVF1" with old "Old" and new "EDGE" becomes
        /// "EDGE|MRURVF1".
        /// </summary>
        private void UpdateFormatNameInNodes(XmlNodeList extraNodes, string formatName, string oldFormatName)
        {
            foreach (XmlNode extraNode in extraNodes)
            {
                var idAttr = extraNode.Attributes["id"];
                // Segments must equal the old name exactly; a segment that only contains it is
                // left as is.
                var ids = idAttr.Value.Split('|');
                string newExtraName = String.Empty;
                for (int i = 0; i < ids.Count(); i++)
                {
                    if (ids[i].Equals(oldFormatName))
                    {
                        newExtraName = newExtraName + formatName + "|";
                    }
                    else
                    {
                        newExtraName = newExtraName + ids[i] + "|";
                    }
                }
                // Split always yields at least one segment, so the rebuilt string ends in a pipe,
                // which is trimmed here.
                idAttr.Value = newExtraName.Substring(0, newExtraName.Length - 1);

            }
        }

        /// <summary>
        /// Takes the old format name from the first segment of the id of the first MRURVF node in
        /// the Format section. It returns null when no such node exists, and throws if the file
        /// cannot be loaded.
        /// </summary>
        private string GetOldFormatName(string settingsFilename)
        {
            string oldFormatName = null;
            var doc = new XmlDocument();
            doc.Load(settingsFilename);
            var rvfNodes = doc.DocumentElement.SelectNodes("//Syrera.EDGE.Format/Node[contains(@id,'MRURVF')]|//SyreRa.EDGE.Format/Node[contains(@id,'MRURVF')]");
            if (rvfNodes.Count > 0)
            {
                var idAttr = rvfNodes[0].Attributes["id"];
                var ids = idAttr.Value.Split('|');
                if (ids.Count() > 0)
                {
                    oldFormatName = ids[0];
                }
            }

            return oldFormatName;
        }

        /// <summary>
        /// For each node, maps every pipe-separated tab name in its value attribute through
        /// listChangedTabNames. Unmapped names are kept and the order is unchanged. Example:
        /// "Survey|Old|Notes" with {Old→New} becomes "Survey|New|Notes".
        /// </summary>
        private void UpdateTabNamesInFormatNode(XmlNodeList nodes, Dictionary<string, string> listChangedTabNames)
        {

            foreach (XmlNode node in nodes)
            {
                var valueAttr = node.Attributes["value"];
                var currentTabNames = valueAttr.Value.Split('|');
                string newTabNames = "";
                string strNewName = "";


                foreach (string templateTabName in currentTabNames)
                {

                    if (listChangedTabNames.Keys.Contains(templateTabName))
                    {
                        strNewName = listChangedTabNames[templateTabName];
                    }
                    else
                    {
                        strNewName = templateTabName;
                    }

                    newTabNames = newTabNames + strNewName + "|";

                }
                // Drops the trailing pipe added by the loop. An empty value splits to one empty
                // name and ends up empty again.
                if (newTabNames.Length > 0)
                {
                    newTabNames = newTabNames.Substring(0, newTabNames.Length - 1);
                }
                valueAttr.Value = newTabNames;
            }

        }

    }
}
