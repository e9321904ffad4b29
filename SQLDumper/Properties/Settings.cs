/*
 * Keeps the user's preferences between runs through the .NET application settings system; each
 * property reads and writes its value by name through the settings base indexer. One instance,
 * reached through Default, is shared by all callers and marked synchronized for use from several
 * threads. Every setting is user-scoped, so saved values go to the user's own configuration, and
 * when none is saved the DefaultSettingValue text is parsed into the property's type.
 */
using System.Configuration;

namespace SQLDumper.Properties
{
    /// <summary>
    /// The user's preferences and chosen language. Defaults are those Preferences.SetDefaultSettings
    /// sets; the enums are kept as integers (FileSizeType 1 = KiloBytes, ExecutingBehaviour 0 =
    /// AddAllRecords, PredefinedEncoding 0 = ANSIDefault).
    /// </summary>
    internal sealed class Settings : ApplicationSettingsBase
    {
        /// <summary>
        /// Created once, on the class's first use, and handed to every caller through Default.
        /// </summary>
        private static readonly Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default { get { return defaultInstance; } }

        /// <summary>
        /// Each key in this[...] must match its property's name, because the base class finds the
        /// setting's metadata by that name; the cast only unboxes the stored value.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("True")]
        public bool CheckForUpdate { get { return (bool)this["CheckForUpdate"]; } set { this["CheckForUpdate"] = value; } }

        /// <summary>
        /// The empty default means no language has been stored.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("")]
        public string CurrentLanguage { get { return (string)this["CurrentLanguage"]; } set { this["CurrentLanguage"] = value; } }

        [UserScopedSetting, DefaultSettingValue("True")]
        public bool EnableAcceleratorVersion { get { return (bool)this["EnableAcceleratorVersion"]; } set { this["EnableAcceleratorVersion"] = value; } }

        [UserScopedSetting, DefaultSettingValue("True")]
        public bool EnableProgressStatus { get { return (bool)this["EnableProgressStatus"]; } set { this["EnableProgressStatus"] = value; } }

        /// <summary>
        /// Held as long: the default text "750" is parsed to a long, so the (long) cast unboxes
        /// without any conversion.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("750")]
        public long FlushBufferFrequency { get { return (long)this["FlushBufferFrequency"]; } set { this["FlushBufferFrequency"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool OneFileByTable { get { return (bool)this["OneFileByTable"]; } set { this["OneFileByTable"] = value; } }

        /// <summary>
        /// Read together with FileSizeType: the default 50 in unit 1, KiloBytes, is 50 × 1024 =
        /// 51200 bytes.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("50")]
        public int MaxFileSize { get { return (int)this["MaxFileSize"]; } set { this["MaxFileSize"] = value; } }

        /// <summary>
        /// Stores a SizeType value, whose members are not in size order: 0 is MegaBytes, 1
        /// KiloBytes, 4 Bytes.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("1")]
        public int FileSizeType { get { return (int)this["FileSizeType"]; } set { this["FileSizeType"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool AlwaysInsertColumnName { get { return (bool)this["AlwaysInsertColumnName"]; } set { this["AlwaysInsertColumnName"] = value; } }

        [UserScopedSetting, DefaultSettingValue("True")]
        public bool SortTable { get { return (bool)this["SortTable"]; } set { this["SortTable"] = value; } }

        [UserScopedSetting, DefaultSettingValue("True")]
        public bool HeaderIncludesExecutionDate { get { return (bool)this["HeaderIncludesExecutionDate"]; } set { this["HeaderIncludesExecutionDate"] = value; } }

        /// <summary>
        /// 0 is AddAllRecords, the one behaviour for which Accelerator.CanUseAccelerator may return
        /// true and Inspector builds no key UpdateStatement.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("0")]
        public int ExecutingBehaviour { get { return (int)this["ExecutingBehaviour"]; } set { this["ExecutingBehaviour"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool SetIdentityOnOff { get { return (bool)this["SetIdentityOnOff"]; } set { this["SetIdentityOnOff"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool SetNoCountOnOption { get { return (bool)this["SetNoCountOnOption"]; } set { this["SetNoCountOnOption"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool IgnoreTimeInDateTime { get { return (bool)this["IgnoreTimeInDateTime"]; } set { this["IgnoreTimeInDateTime"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool AlwaysInsertBrackets { get { return (bool)this["AlwaysInsertBrackets"]; } set { this["AlwaysInsertBrackets"] = value; } }

        [UserScopedSetting, DefaultSettingValue("1000")]
        public int SetGOEachNStatements { get { return (int)this["SetGOEachNStatements"]; } set { this["SetGOEachNStatements"] = value; } }

        [UserScopedSetting, DefaultSettingValue("False")]
        public bool CustomOutputFileName { get { return (bool)this["CustomOutputFileName"]; } set { this["CustomOutputFileName"] = value; } }

        [UserScopedSetting, DefaultSettingValue("")]
        public string Encoding { get { return (string)this["Encoding"]; } set { this["Encoding"] = value; } }

        [UserScopedSetting, DefaultSettingValue("")]
        public string OutputDirPath { get { return (string)this["OutputDirPath"]; } set { this["OutputDirPath"] = value; } }

        [UserScopedSetting, DefaultSettingValue("")]
        public string OutputFileName { get { return (string)this["OutputFileName"]; } set { this["OutputFileName"] = value; } }

        /// <summary>
        /// Holds an EncodingTypes value: 0 ANSIDefault, 1 Unicode, 2 UTF8, 3 ASCII, 4 Other.
        /// </summary>
        [UserScopedSetting, DefaultSettingValue("0")]
        public int PredefinedEncoding { get { return (int)this["PredefinedEncoding"]; } set { this["PredefinedEncoding"] = value; } }
    }
}
