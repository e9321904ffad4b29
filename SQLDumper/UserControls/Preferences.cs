/*
 * Lets the user view, edit, save or reset the program's stored preferences through three child
 * option controls and a startup-update checkbox. The constructor fills the controls with built-in
 * defaults, and Run then replaces them with the values held in the application settings. Save
 * copies the controls back into the settings and persists them, while Cancel leaves the settings
 * as they were; both raise OnClose for the host. The default-preferences button only changes the
 * controls, so its values reach the settings only through a later Save.
 */
using System;
using System.Text;
using System.Windows.Forms;
using SQLDumper.UI.Resources;
using Entities = SQLDumper.Templates;
using Bririvo.UI.Controls;
using Bririvo.Core;
using SQLDumper.Core;

namespace SQLDumper.UserControls
{
    public partial class Preferences : BaseUserControl
    {
        /// <summary>
        /// Used only by the cached-server reset, which calls it without a null check, so it must be
        /// assigned before that button is clicked. The getter is private, so other code can set
        /// this but not read it.
        /// </summary>
        public SqlConnector currentSqlConnector { private get; set; }

        public Preferences()
        {
            // Creates the child controls; InitializeLabels and SetDefaultSettings write to them,
            // so calling either first would hit null fields.
            InitializeComponent();
            // Replaces the designer's fixed English texts with those from the language resources.
            InitializeLabels();
            // These defaults are what the control shows until Run loads the stored values over
            // them.
            SetDefaultSettings();
        }

        /// <summary>
        /// Each call reloads from the settings, so any unsaved edits left in the controls are
        /// overwritten.
        /// </summary>
        public override void Run()
        {
            chkUpdatesAtStartup.Checked = SQLDumper.Properties.Settings.Default.CheckForUpdate;
            // The control's own children are passed, so the stored values land in the controls
            // this control displays and Save later reads.
            FillStoredSettings(ref configOp,
                               ref dumpingScriptingOptions1,
                               ref dumpingOptions1);
        }

        /// <summary>
        /// Copies every option shown by the child controls into the stored settings. A new option
        /// must be added here, in SetDefaultSettings and in FillStoredSettings together.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            SQLDumper.Properties.Settings.Default.CheckForUpdate        = chkUpdatesAtStartup.Checked;
            SQLDumper.Properties.Settings.Default.EnableAcceleratorVersion = configOp.EnableAcceleratorVersion;
            SQLDumper.Properties.Settings.Default.EnableProgressStatus  = configOp.EnableProgressStatus;
            SQLDumper.Properties.Settings.Default.FlushBufferFrequency  = configOp.FlushBufferFrequency;

            SQLDumper.Properties.Settings.Default.OneFileByTable          = dumpingScriptingOptions1.OneFileByTable;
            SQLDumper.Properties.Settings.Default.MaxFileSize             = dumpingScriptingOptions1.MaxFileSize;
            // Enums are stored as integers and cast back in FillStoredSettings, so renumbering
            // their members changes the meaning of values already saved.
            SQLDumper.Properties.Settings.Default.FileSizeType            = Convert.ToInt32(dumpingScriptingOptions1.FileSizeType);
            SQLDumper.Properties.Settings.Default.AlwaysInsertColumnName  = dumpingScriptingOptions1.AlwaysInsertColumnName;
            SQLDumper.Properties.Settings.Default.SortTable               = dumpingScriptingOptions1.SortTable;
            SQLDumper.Properties.Settings.Default.HeaderIncludesExecutionDate = dumpingScriptingOptions1.HeaderIncludesExecutionDate;
            // The int cast here and Convert.ToInt32 above give the same number; either way it must
            // round-trip through the matching enum cast in FillStoredSettings.
            SQLDumper.Properties.Settings.Default.ExecutingBehaviour      = (int)dumpingScriptingOptions1.ExecutingBehaviour;
            SQLDumper.Properties.Settings.Default.SetIdentityOnOff        = dumpingScriptingOptions1.SetIdentityOnOff;
            SQLDumper.Properties.Settings.Default.SetNoCountOnOption      = dumpingScriptingOptions1.SetNoCountOnOption;
            SQLDumper.Properties.Settings.Default.IgnoreTimeInDateTime    = dumpingScriptingOptions1.IgnoreTimeInDateTime;
            SQLDumper.Properties.Settings.Default.AlwaysInsertBrackets    = dumpingScriptingOptions1.AlwaysInsertBrackets;
            SQLDumper.Properties.Settings.Default.SetGOEachNStatements    = dumpingScriptingOptions1.SetGOEachNStatements;
            SQLDumper.Properties.Settings.Default.CustomOutputFileName    = dumpingOptions1.CustomOutputFileName;
            SQLDumper.Properties.Settings.Default.Encoding                = dumpingOptions1.Encoding;
            SQLDumper.Properties.Settings.Default.OutputDirPath           = dumpingOptions1.OutputDirPath;
            SQLDumper.Properties.Settings.Default.OutputFileName          = dumpingOptions1.OutputFileName;
            SQLDumper.Properties.Settings.Default.PredefinedEncoding      = (int)dumpingOptions1.PredefinedEncoding;
            // Writes the in-memory settings to the user's settings store; without it the new
            // values last only until the program exits.
            SQLDumper.Properties.Settings.Default.Save();

            // OnClose is raised with null event arguments, and only when a handler is attached.
            if (OnClose != null) OnClose(this, null);
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Nothing is written, so the stored settings keep their old values; edits stay in the
            // controls until the next Run reloads them.
            if (OnClose != null) OnClose(this, null);
        }

        /// <summary>
        /// Used at construction and by the default-preferences button; it sets only the child
        /// option controls and writes nothing to the settings.
        /// </summary>
        private void SetDefaultSettings()
        {
            configOp.EnableAcceleratorVersion = true;
            configOp.EnableProgressStatus = true;
            configOp.FlushBufferFrequency = 750L;

            dumpingScriptingOptions1.OneFileByTable = false;
            // Together with the KiloBytes size type below, the default limit is 50 KB.
            dumpingScriptingOptions1.MaxFileSize = 50;
            dumpingScriptingOptions1.FileSizeType = Core.Types.SizeType.KiloBytes;
            dumpingScriptingOptions1.AlwaysInsertColumnName = false;
            dumpingScriptingOptions1.SortTable = true;
            dumpingScriptingOptions1.HeaderIncludesExecutionDate = true;
            dumpingScriptingOptions1.ExecutingBehaviour = Entities.ScriptingOptionsDef.ScriptingBehaviour.AddAllRecords;
            dumpingScriptingOptions1.SetIdentityOnOff = false;
            dumpingScriptingOptions1.SetNoCountOnOption = false;
            dumpingScriptingOptions1.IgnoreTimeInDateTime = false;
            dumpingScriptingOptions1.AlwaysInsertBrackets = false;
            dumpingScriptingOptions1.SetGOEachNStatements = 1000;

            dumpingOptions1.CustomOutputFileName = false;
            dumpingOptions1.Encoding = string.Empty;
            dumpingOptions1.OutputDirPath = string.Empty;
            dumpingOptions1.OutputFileName = string.Empty;
            // The three path and encoding strings are left empty here.
            dumpingOptions1.PredefinedEncoding = Bririvo.Core.Types.EncodingTypes.ANSIDefault;
        }

        private void btnSetDefaultPrefs_Click(object sender, EventArgs e)
        {
            // Neither chkUpdatesAtStartup nor the stored settings change here; Save must follow
            // for the defaults to persist, and Cancel keeps the old stored values.
            SetDefaultSettings();
        }

        
        private void btnResetAutoComplete_Click(object sender, EventArgs e)
        {
            // Acts through the connector assigned to currentSqlConnector and changes no stored
            // preference; nothing here saves or closes the control.
            currentSqlConnector.ClearCachedServers(true);
        }
        #region InitializeLabels

        /// <summary>
        /// Public, so it can be called again to reload the captions; it sets only this control's
        /// own six texts, not those of the child option controls.
        /// </summary>
        public void InitializeLabels()
        {
            btnSave.Text = Language.Preferences_btnSave;
            btnCancel.Text = Language.Preferences_btnCancel;
            lbTitle.Text = Language.Preferences_Title;
            chkUpdatesAtStartup.Text = Language.Preferences_chkUpdatesAtStartup;
            btnSetDefaultPrefs.Text = Language.Preferences_btnSetDefaultPrefs;
            btnResetAutoComplete.Text = Language.Preferences_btnResetAutoComplete;
        }

        #endregion

        #region Load Default Config MetodosDesenvolvidos

        /// <summary>
        /// Reads the stored settings into whichever controls the caller passes. Run passes this
        /// control's own.
        /// </summary>
        public void FillStoredSettings(ref SQLDumper.UI.Controls.ConfigOptions configOptions,
                                               ref SQLDumper.UI.Controls.DumpingScriptingOptions scriptingOptions,
                                               ref SQLDumper.UI.Controls.DumpingOptions outputOptions)
        {
            // Each property is copied straight from the settings with no range check, so a value
            // out of range in the settings store reaches the controls unchanged.
            configOptions.EnableAcceleratorVersion = SQLDumper.Properties.Settings.Default.EnableAcceleratorVersion;
            configOptions.EnableProgressStatus = SQLDumper.Properties.Settings.Default.EnableProgressStatus;
            configOptions.FlushBufferFrequency = SQLDumper.Properties.Settings.Default.FlushBufferFrequency;

            scriptingOptions.OneFileByTable = SQLDumper.Properties.Settings.Default.OneFileByTable;
            scriptingOptions.MaxFileSize = SQLDumper.Properties.Settings.Default.MaxFileSize;
            // An integer with no matching SizeType member is cast without error and passed to the
            // control as an unnamed value; the same holds for the two enum casts below.
            scriptingOptions.FileSizeType = (Core.Types.SizeType)SQLDumper.Properties.Settings.Default.FileSizeType;
            scriptingOptions.AlwaysInsertColumnName = SQLDumper.Properties.Settings.Default.AlwaysInsertColumnName;
            scriptingOptions.SortTable = SQLDumper.Properties.Settings.Default.SortTable;
            scriptingOptions.HeaderIncludesExecutionDate = SQLDumper.Properties.Settings.Default.HeaderIncludesExecutionDate;
            scriptingOptions.ExecutingBehaviour = (Entities.ScriptingOptionsDef.ScriptingBehaviour)SQLDumper.Properties.Settings.Default.ExecutingBehaviour;
            scriptingOptions.SetIdentityOnOff = SQLDumper.Properties.Settings.Default.SetIdentityOnOff;
            scriptingOptions.SetNoCountOnOption = SQLDumper.Properties.Settings.Default.SetNoCountOnOption;
            scriptingOptions.IgnoreTimeInDateTime = SQLDumper.Properties.Settings.Default.IgnoreTimeInDateTime;
            scriptingOptions.AlwaysInsertBrackets = SQLDumper.Properties.Settings.Default.AlwaysInsertBrackets;
            scriptingOptions.SetGOEachNStatements = SQLDumper.Properties.Settings.Default.SetGOEachNStatements;

            outputOptions.CustomOutputFileName = SQLDumper.Properties.Settings.Default.CustomOutputFileName;
            // The stored Encoding string is copied as it is, so the empty string written by
            // SetDefaultSettings and saved unchanged comes back empty.
            outputOptions.Encoding = SQLDumper.Properties.Settings.Default.Encoding;
            outputOptions.OutputDirPath = SQLDumper.Properties.Settings.Default.OutputDirPath;
            outputOptions.OutputFileName = SQLDumper.Properties.Settings.Default.OutputFileName;
            outputOptions.PredefinedEncoding = (Bririvo.Core.Types.EncodingTypes)SQLDumper.Properties.Settings.Default.PredefinedEncoding;
        }

        #endregion

    }
}
