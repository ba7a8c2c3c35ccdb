/*
 * Fixed English texts and one image for the configuration tool's dialogs and message boxes, as
 * compile-time constants that callers read directly. Title_ entries read as window captions and
 * msg_ entries as message bodies. Some bodies carry a {0} placeholder that string.Format fills,
 * and some end in ": " or a line break, so text appended to them reads as a continuation.
 */
namespace EDGE_Configuration.My
{
    /// <summary>
    /// Texts and images of the configuration tool.
    /// </summary>
    internal static class Resources
    {
        /// <summary>
        /// Each read builds a new blank 32 by 32 bitmap, so every caller gets its own image object
        /// and nothing is drawn in it.
        /// </summary>
        internal static System.Drawing.Image Settings32 { get { return new System.Drawing.Bitmap(32, 32); } }

        /// <summary>
        /// Being const, each value here is copied into every use at compile time rather than looked
        /// up at run time.
        /// </summary>
        internal const string EDGEConfiguration = "EDGE Configuration";

        internal const string Title_Delete = "Delete";
        internal const string Title_Enum = "Enumeration Value";
        internal const string Title_EnumName = "Enumeration Name";
        internal const string Title_EnumSectionLength = "Enumeration Length";
        internal const string Title_Error = "Error";
        internal const string Title_Notice = "Notice";
        internal const string Title_Save = "Save";
        internal const string Title_SettingsMigration = "Settings Migration";
        internal const string Title_Warning = "Warning";

        internal const string msg_AreYouSure = "Are you sure you want to delete the selected value?";
        internal const string msg_ConfigFileNotFound = "No configuration file was found in the old installation.";
        internal const string msg_ConfigFileOverwritten = "The current configuration file will be replaced by the file you select. Continue?";
        internal const string msg_ConfigMergeFailed = "The selected file is the current configuration file; nothing was replaced.";
        internal const string msg_ConfigMergeSuccess = "The configuration file was replaced.";
        /// <summary>
        /// {0} is filled by string.Format; if the text is shown without formatting, the braces
        /// print literally.
        /// </summary>
        internal const string msg_ConfigMigrateFailed = "The configuration file {0} could not be migrated.";
        internal const string msg_ConfirmMigrate = "Settings were migrated. Migrate the enumerations and configuration of the format as well?";
        /// <summary>
        /// The doubled backslash yields a single one, so the message shows the path Formats\EDGE.
        /// </summary>
        internal const string msg_ConfirmMigrateSameDirectory = "Is the old format in the Formats\\EDGE folder of the old installation?";
        internal const string msg_CurrentEnumWillBeOverwritten = "The current enumerations will be merged with the file you select and overwritten. Continue?";
        internal const string msg_EnterNewEnum = "Enter the new value:";
        internal const string msg_EnterNewEnumSectionName = "Enter the name of the new enumeration:";
        internal const string msg_EnumCannotContainSpaces = "The name of an enumeration cannot contain spaces.";
        internal const string msg_EnumCannotStartWithXml = "The name of an enumeration cannot start with \"xml\".";
        internal const string msg_EnumExist = "An enumeration with this name already exists.";
        internal const string msg_EnumFileNotFound = "No enumeration file was found in the old installation.";
        internal const string msg_EnumMergeFailed = "The enumeration file could not be merged.";
        internal const string msg_EnumMergeSuccess = "The enumeration file was merged.";
        internal const string msg_EnumMigrateFailed = "The enumeration file {0} could not be migrated";
        /// <summary>
        /// The bounds 0 and 255 are only wording here; editing the text changes no check.
        /// </summary>
        internal const string msg_EnumMustBeInRange = "The length must be between 0 and 255.";
        internal const string msg_EnumMustBeInt = "The length must be a whole number.";
        internal const string msg_EnumMustStartWithChar = "The name of an enumeration must start with a letter.";
        internal const string msg_EnumValueExist = "This value already exists.";
        internal const string msg_FormatMustOpenForConfig = "A format must be open to configure it.";
        internal const string msg_FormatNotMatched = "The selected file belongs to another format. Use it anyway?";
        /// <summary>
        /// {0} is a string.Format placeholder, like the one in msg_SelectAFile below.
        /// </summary>
        internal const string msg_InvalidFileType = "{0} is not a file of the expected type.";
        internal const string msg_InvalidFilename = "The file name is not valid.";
        /// <summary>
        /// Ends in a line break, so a list of invalid lookups appended after it starts on its own
        /// line.
        /// </summary>
        internal const string msg_InvalidLookup = "These lookups are not valid; correct them before saving:\n";
        internal const string msg_KeyFieldsUpperCannotBeEdited = "ConvertKeyFieldsToUpper cannot be edited here; use the upper case key values option.";
        /// <summary>
        /// The 64 is only wording here; nothing in this class sets that value.
        /// </summary>
        internal const string msg_MaxValueLength = "Enter the maximum length of a value (blank for 64):";
        /// <summary>
        /// This text and the next end in ": ", so an appended error message follows the colon.
        /// </summary>
        internal const string msg_Migrate63Failed = "Migrating the settings to version 6.3 failed: ";
        internal const string msg_Migrate64Failed = "Migrating to version 6.4 failed: ";
        internal const string msg_MoreThan1TypeFileFound = "More than one file of this kind was found; select the one to use.";
        internal const string msg_MustSaveEddBeforeConfig = "Save the EDD before configuring the format.";
        internal const string msg_OracleWarning = "Without upper case key values, keys that differ only in case may not load into an Oracle database.";
        internal const string msg_SaveBeforeMergingEnumFile = "Save your changes before merging the enumeration file?";
        internal const string msg_SaveBeforeOverwriteConfig = "Save your changes before replacing the configuration file?";
        internal const string msg_SaveChanges = "Save your changes?";
        internal const string msg_SaveDataBeforeMigratingData = "Save your changes before migrating?";
        /// <summary>
        /// {0} takes the kind of file to select, through string.Format.
        /// </summary>
        internal const string msg_SelectAFile = "Select the {0} file";
        internal const string msg_SelectConfigFileToMerge = "Select the configuration file (*_Config.xml)";
        internal const string msg_SelectEnumFileToMerge = "Select the enumeration file (*-enum.xml)";
        internal const string msg_SelectFormatFolder = "Select the folder of the old format";
        internal const string msg_SelectLookupValue = "Select a lookup first.";
        internal const string msg_SelectLookupValueColumn = "The lookup has no columns to choose from.";
        internal const string msg_SelectSettingsFile = "Select the old settings file";
        internal const string msg_SettingsMigrateSuccess = "The settings were migrated.";
        internal const string msg_SettingsNotFound = "No settings file was found in the selected folder.";
        internal const string msg_SettingsOverwritten = "The current settings will be replaced by the file you select. Continue?";
        internal const string msg_UnableToEditIfFormatZip = "A zipped format cannot be configured.";
        internal const string msg_UnableToReadFile = "The file could not be read.";
        internal const string msg_UnableToSaveData = "The changes could not be saved.";
        /// <summary>
        /// Same text as msg_EnterNewEnum, kept as a separate constant, so each can change without
        /// the other.
        /// </summary>
        internal const string msg_UpdateEnumValue = "Enter the new value:";
    }
}
