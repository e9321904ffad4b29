/*
 * Main window of a SQL Server data dump tool, built around one Template object that holds the
 * connection, selection, output, scripting and configuration settings. FillInfoFromTemplate pushes
 * the template into the option controls and FillTemplateFromControls copies them back, so the
 * template is refreshed from the screen before it is saved or executed. Connector events drive the
 * state: a database change connects and fills the controls, and a disconnect swaps in a fresh
 * template and locks the options. Execute runs a Generator on the UI thread, and its progress,
 * message, warning and error events update the status label, the progress panel and the lock
 * state. Overlays are hosted in pnlInclude by OpenControl, which snapshots and disables the other
 * top-level controls until OnCloseControl restores them, while the showCopyright flag decides
 * whether a neutral DisplayInfo call may overwrite a warning or error still on the status label.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Globalization;
using System.Threading;
using SQLDumper.Templates;
using SQLDumper.Core.Dynamic;
using SQLDumper.UI.Resources;
using SQLDumper.Engine;
using SQLDumper.Engine.Handlers;
using SQLDumper.UI.Controls;
using Bririvo.UI.Controls;
using Bririvo.Core;
using Bririvo.Core.Handlers;
using SQLDumper.UserControls;

namespace SQLDumper
{
    public class MainForm : Form
    {
        /// <summary>
        /// When false, DisplayInfo drops every DisplayTypes.None call, so a warning or error stays
        /// on lbInfo; it starts false, MainForm_Load and onMessaging set it to true, and a failed
        /// run, onWarning and onError clear it.
        /// </summary>
        private bool showCopyright;
        /// <summary>
        /// Every handler reads and writes settings through this field; disconnecting and loading a
        /// template replace it with a new Template instead of clearing the old one.
        /// </summary>
        private Template currentTemplate;
        /// <summary>
        /// Null until the first Execute click; each run overwrites it and nothing clears it
        /// afterwards, so CancelProcess acts on the most recent generator.
        /// </summary>
        private Generator sqlGen;

        /// <summary>
        /// Snapshot of one top-level control's Enabled state, keyed by control name, so it can be
        /// restored after an overlay closes.
        /// </summary>
        private struct ControlInfo
        {
            public string Identifier;
            public bool State;

            public ControlInfo(string identifier, bool state)
            {
                Identifier = identifier;
                State = state;
            }
        }
        /// <summary>
        /// Rebuilt on every OpenControl call and read back by OnCloseControl.
        /// </summary>
        private List<ControlInfo> ControlState;

        #region Public Methods

        public MainForm()
        {
            InitializeComponent();
            // These three subscriptions are the only events this form takes from the connector;
            // connect, disconnect and connector messages all arrive through them.
            sqlConnector1.OnDatabaseChange += OnDatabaseChange;
            sqlConnector1.OnDisconnect += OnDatabaseDisconnect;
            sqlConnector1.OnMessaging += onMessaging;
            currentTemplate = new Template();
            // This Preferences control is created only to fill the three option controls through
            // its ref parameters; it is never shown, unlike the one the Preferences menu item
            // opens.
            Preferences pref = new Preferences();
            // The defaults are written into the controls first and then copied into the template,
            // so both start out equal.
            pref.FillStoredSettings(ref configOptions1, ref dumpingScriptingOptions1, ref dumpingOptions1);
            FillTemplateFromControls();
        }

        #endregion Public Methods

        #region Event Handlers

        private void OnDatabaseDisconnect(object sender, EventArgs e)
        {
            // With false only the options, Execute and the progress panel are locked; the
            // connector and menus stay usable so the user can connect again or load a template.
            DisableControls(false);
            // Disconnecting drops the template's connection, any loaded template file name and the
            // selection; the selector and the progress panel are emptied with it. The options
            // shown are kept, so the next connection starts from them as the first one did.
            currentTemplate = new Template();
            // The selector is pointed at the new template's lists and redrawn, so it no longer
            // shows the old connection's tables, views and queries.
            dumpingSelector1.Tables = currentTemplate.DataDef.Tables;
            dumpingSelector1.Views = currentTemplate.DataDef.Views;
            dumpingSelector1.SqlQueries = currentTemplate.DataDef.SqlQueries;
            dumpingSelector1.FillInfo();
            processStatus1.Stop();
            // Copies the kept option values into the fresh template; the selector lists it reads
            // back are the ones just taken from that template, so the selection stays as reset.
            FillTemplateFromControls();
        }

        private void OnDatabaseChange(object sender, EventArgs e)
        {
            // The connection fields are refreshed from the connector on every change, including
            // one with an empty database name.
            currentTemplate.ConnDef.AuthMethodDescription = sqlConnector1.AuthenticationMethod;
            currentTemplate.ConnDef.Password = sqlConnector1.Password;
            currentTemplate.ConnDef.Server = sqlConnector1.ServerName;
            currentTemplate.ConnDef.Username = sqlConnector1.Login;
            // The sender's string form carries the database name; when it is empty nothing is
            // connected and the template keeps its previous database.
            if (!String.IsNullOrEmpty(sender.ToString()))
            {
                currentTemplate.ConnDef.Database = sender.ToString();
                // Any failure in connecting, filling the selection or filling the controls ends in
                // the catch below, which shows the message as an error and switches connector
                // messaging off; the option controls are then not re-enabled by this handler.
                try
                {
                    // Relies on the ConnDef fields set just above, so those assignments must stay
                    // before this call.
                    currentTemplate.ConnDef.SqlInfo = new SqlServerInfo(Bririvo.Core.Sql.Connect.ToDatabase(currentTemplate.ConnDef.AuthMethod, currentTemplate.ConnDef.Server, currentTemplate.ConnDef.Username, currentTemplate.ConnDef.Password, currentTemplate.ConnDef.Database), currentTemplate.ConnDef.Database);
                    // The table and view selection is read from the database only when no template
                    // file is loaded, so a loaded template keeps its own selection.
                    if (String.IsNullOrEmpty(currentTemplate.CurrentTemplateFileName))
                        Templates.Loading.FillTablesViewsTab(currentTemplate);

                    // Through EnableControls(false) this call re-enables the option controls and
                    // the progress panel, and a loaded template's output and scripting settings
                    // reach the screen here.
                    FillInfoFromTemplate();
                }
                catch (Exception ex) { DisplayInfo(ex.Message, DisplayTypes.Error); sqlConnector1.EnableMessaging = false; }
            }
        }

        private void openSettingsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            OpenFileDialog openFileDialog1 = new OpenFileDialog();
            // Starts in the user's documents folder, and RestoreDirectory puts the process's
            // current directory back after the dialog closes.
            openFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            openFileDialog1.Filter = "xml files (*.xml)|*.xml";
            openFileDialog1.FilterIndex = 2;
            openFileDialog1.RestoreDirectory = true;
            openFileDialog1.Multiselect = false;
            openFileDialog1.CheckFileExists = true;

            if (openFileDialog1.ShowDialog() == DialogResult.OK)
            {
                DisplayInfo(Language.Main_LoadingTemplate, DisplayTypes.Message);
                // A fresh template is used so no settings from the previous one survive the load.
                currentTemplate = new Template();
                // The option controls are not touched here; the loaded settings reach them only
                // when FillInfoFromTemplate runs on a later OnDatabaseChange.
                currentTemplate.LoadTemplate(openFileDialog1.FileName);
                // Hands the loaded connection values to the connector so it shows the template's
                // connection.
                sqlConnector1.SetConnectionValues(currentTemplate.ConnDef.AuthMethod, currentTemplate.ConnDef.Server, currentTemplate.ConnDef.Username, currentTemplate.ConnDef.Password, currentTemplate.ConnDef.Database);
                DisplayInfo(string.Empty, DisplayTypes.None);
            }
        }

        private void saveSettingsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SaveFileDialog saveFileDialog1 = new SaveFileDialog();
            saveFileDialog1.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            saveFileDialog1.Filter = "xml files (*.xml)|*.xml";
            saveFileDialog1.FilterIndex = 2;
            saveFileDialog1.CheckPathExists = true;
            saveFileDialog1.RestoreDirectory = true;
            if (saveFileDialog1.ShowDialog() == DialogResult.OK)
            {
                DisplayInfo(Language.Main_SavingTemplate, DisplayTypes.Message);
                // The controls are copied into the template so the file holds the current screen
                // state.
                FillTemplateFromControls();
                currentTemplate.SaveTemplate(saveFileDialog1.FileName);
                // As after loading, the saving message stays on lbInfo when showCopyright is
                // false.
                DisplayInfo(string.Empty, DisplayTypes.None);
            }
        }

        private void exitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Application.Exit raises FormClosing on the open forms, so Main_FormClosing still
            // asks for confirmation and can cancel the exit.
            Application.Exit();
        }

        private void checkUpdatesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            CheckUpdates();
        }

        private void aboutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Each About click builds a new AboutBox; OpenControl disposes whatever overlay
            // pnlInclude held before.
            OpenControl(new AboutBox());
        }

        private void preferencesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Preferences pref = new Preferences();
            // The overlay is given this form's own connector instance, not a copy of its values.
            pref.currentSqlConnector = this.sqlConnector1;
            OpenControl(pref);
        }

        private void MainForm_Load(object sender, EventArgs e)
        {
            showCopyright = true;
            // No database is connected at start, so the options, Execute and the progress panel
            // begin locked.
            DisableControls(false);
            // The culture must be applied before RefreshControls, because the labels are read from
            // the language resources for the current UI culture.
            CultureInfo cultureInfo = new CultureInfo(SQLDumper.Properties.Settings.Default.CurrentLanguage);
            Thread.CurrentThread.CurrentCulture = cultureInfo;
            Thread.CurrentThread.CurrentUICulture = cultureInfo;
            RefreshControls();

            DisplayInfo(string.Empty, DisplayTypes.None);
            if (SQLDumper.Properties.Settings.Default.CheckForUpdate)
            {
                // The form is shown and painted, and pending messages are processed, before the
                // update check opens its panel over it.
                this.Show();
                this.Refresh();
                Application.DoEvents();
                // The update check opens as an overlay, so the main form stays locked until it
                // closes.
                CheckUpdates();
            }
        }

        private void Main_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Closing the main form ends the whole application.
            Application.Exit();
        }

        private void Main_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The prompt appears on every close request that reaches this handler, including one
            // raised by Application.Exit from the Exit menu item.
            DialogResult dr = MessageBox.Show(Language.Main_ConfirmExit, Language.Main_MessageTitle, MessageBoxButtons.YesNo);
            if (dr == DialogResult.No)
            {
                e.Cancel = true;
                return;
            }

            // Language and settings are saved and the generator is stopped only after the user
            // confirms; answering No cancels the close and keeps everything as it was.
            SQLDumper.Properties.Settings.Default.CurrentLanguage = Thread.CurrentThread.CurrentCulture.ToString();
            SQLDumper.Properties.Settings.Default.Save();
            // Stops the last generator, if one was created, before the form goes away.
            CancelProcess();
        }

        #endregion Event Handlers

        #region Private Methods

        /// <summary>
        /// Requires the ControlState built by the OpenControl call that opened the overlay; a
        /// top-level control missing from that snapshot keeps its current Enabled state.
        /// </summary>
        private void OnCloseControl(object sender, EventArgs e)
        {
            // Restores each top-level control by matching its name against the snapshot; the first
            // matching entry wins.
            for (int i = 0; i < this.Controls.Count; i++)
                for (int j = 0; j < ControlState.Count; j++)
                    if (Controls[i].Name.Equals(ControlState[j].Identifier))
                    {
                        Controls[i].Enabled = ControlState[j].State;
                        break;
                    }

            // pnlInclude is itself in the snapshot, so the loop above already gave back its
            // earlier Enabled state; here it is only hidden and moved behind the other controls.
            pnlInclude.Visible = false;
            pnlInclude.SendToBack();
        }

        /// <summary>
        /// Shows a user control as an overlay in pnlInclude, replacing any previous content, and
        /// disables every other top-level control until the overlay raises OnClose.
        /// </summary>
        private void OpenControl(BaseUserControl uc)
        {
            // Each overlay is a new instance, so this handler is attached once per overlay and
            // OnCloseControl runs when that overlay raises OnClose.
            uc.OnClose += OnCloseControl;
            // Disposing a child removes it from pnlInclude.Controls, so the loop runs backwards to
            // keep the remaining indexes valid.
            for (int i = pnlInclude.Controls.Count - 1; i >= 0; i--)
                pnlInclude.Controls[i].Dispose();
            pnlInclude.Controls.Clear();
            pnlInclude.Controls.Add(uc);
            // Centres using the outer form size, borders included, and integer division truncates:
            // a form 841 wide and a control 400 wide give x = 220.
            int x = (this.Size.Width - uc.Size.Width) / 2;
            int y = (this.Size.Height - uc.Size.Height) / 2;
            // pnlInclude is AutoSize with GrowAndShrink, so it takes the overlay's size and
            // placing the panel places the overlay.
            pnlInclude.Location = new System.Drawing.Point(x, y);
            pnlInclude.Visible = true;
            // The snapshot records the states DisableControls or EnableControls last left, for
            // example a locked Execute button when no database is connected, so closing the
            // overlay brings back exactly those states rather than enabling everything.
            ControlState = new List<ControlInfo>(this.Controls.Count);
            for (int i = 0; i < this.Controls.Count; i++)
            {
                ControlState.Add(new ControlInfo(this.Controls[i].Name, this.Controls[i].Enabled));
                this.Controls[i].Enabled = false;
            }

            // The loop above also disabled pnlInclude, since it is one of the form's controls, so
            // it must be re-enabled here or the hosted control would not take input.
            pnlInclude.Enabled = true;
            pnlInclude.BringToFront();
            // Run is called only after the overlay is visible and the rest of the form is locked.
            uc.Run();
        }

        private void CheckUpdates()
        {
            // Title and version are read from fresh AboutBox instances on every check.
            CheckUpdates checkUpdates = new CheckUpdates(currentTitle(), CurrentVersion());
            OpenControl(checkUpdates);
        }

        /// <summary>
        /// The Version constructor throws if the assembly version string is not a valid version.
        /// </summary>
        private System.Version CurrentVersion()
        {
            // A throwaway AboutBox is created only to read its AssemblyVersion property.
            return new System.Version(new AboutBox().AssemblyVersion);
        }

        private string currentTitle()
        {
            return new AboutBox().AssemblyTitle;
        }

        private string currentCopyright()
        {
            // DisplayInfo uses this text whenever it is given an empty or null message.
            return new AboutBox().AssemblyCopyright;
        }

        /// <summary>
        /// With executeClick false (no database) the progress panel is disabled as well; with true
        /// (a run in progress) the connector and menus are also locked so settings cannot change
        /// mid-run, and Cancel shows over Execute.
        /// </summary>
        private void DisableControls(bool executeClick)
        {
            dumpingOptions1.Enabled = false;
            dumpingScriptingOptions1.Enabled = false;
            dumpingSelector1.Enabled = false;
            configOptions1.Enabled = false;
            // These five are locked in both modes; only the progress panel, connector, Cancel
            // button and menus depend on executeClick.
            btnExecute.Enabled = false;
  
            if (!executeClick)
                processStatus1.Enabled = false;
            else
            {
                // During a run the progress panel is left as it was, so a panel enabled by the
                // last connection keeps showing progress.
                sqlConnector1.Enabled = false;
                btnCancelProcess.Visible = true;
                this.fileToolStripMenuItem.Enabled = false;
                this.toolsToolStripMenuItem.Enabled = false;
                this.helpToolStripMenuItem.Enabled = false;
                languageToolStripMenuItem.Enabled = false;
            }
        }

        /// <summary>
        /// Mirror of DisableControls: false re-enables the progress panel, true unlocks the
        /// connector and menus.
        /// </summary>
        private void EnableControls(bool executeClick)
        {
            dumpingOptions1.Enabled = true;
            dumpingScriptingOptions1.Enabled = true;
            dumpingSelector1.Enabled = true;
            configOptions1.Enabled = true;
            // After EnableControls(true) the progress panel is neither enabled nor disabled; its
            // state from the last connect or disconnect stands.
            btnExecute.Enabled = true;

            if (!executeClick)
                processStatus1.Enabled = true;
            else
            {
                sqlConnector1.Enabled = true;
                btnCancelProcess.Visible = false;
                this.fileToolStripMenuItem.Enabled = true;
                this.toolsToolStripMenuItem.Enabled = true;
                this.helpToolStripMenuItem.Enabled = true;
                languageToolStripMenuItem.Enabled = true;
            }
        }

        private void RefreshControls()
        {
            // Relabels the form and every option control from the language resources of the
            // current UI culture; the menu check marks are set last.
            InitializeLabels();
            sqlConnector1.InitializeLabels();
            dumpingOptions1.InitializeLabels();
            dumpingScriptingOptions1.InitializeLabels();
            dumpingSelector1.InitializeLabels();
            configOptions1.InitializeLabels();
            processStatus1.InitializeLabels();
            // Only the exact culture name pt-PT counts as Portuguese; any other culture marks
            // English.
            if( System.Threading.Thread.CurrentThread.CurrentCulture.Name.Equals("pt-PT"))
            {
                portuguesToolStripMenuItem.Checked = true;
                englishToolStripMenuItem.Checked = false;
            }else
            {
                portuguesToolStripMenuItem.Checked = false;
                englishToolStripMenuItem.Checked = true;
            }
        }

        /// <summary>
        /// Pushes every template setting into the option controls, then re-enables them without
        /// touching the connector or menus.
        /// </summary>
        private void FillInfoFromTemplate()
        {
            // The field order mirrors FillTemplateFromControls; a setting added to one method must
            // be added to the other, or it will not survive a save, load and reconnect.
            configOptions1.EnableAcceleratorVersion = currentTemplate.ConfigDef.EnableAcceleratorVersion;
            configOptions1.EnableProgressStatus = currentTemplate.ConfigDef.EnableProgressStatus;
            configOptions1.FlushBufferFrequency = currentTemplate.ConfigDef.FlushBufferFrequency;

            // The selector is enabled before its lists are assigned and FillInfo runs, ahead of
            // the other controls, which EnableControls(false) enables at the end.
            dumpingSelector1.Enabled = true;
            dumpingSelector1.Tables = currentTemplate.DataDef.Tables;
            dumpingSelector1.Views = currentTemplate.DataDef.Views;
            dumpingSelector1.SqlQueries = currentTemplate.DataDef.SqlQueries;
            dumpingSelector1.FillInfo();

            dumpingOptions1.CustomOutputFileName = currentTemplate.OutputDef.CustomOutputFileName;
            dumpingOptions1.Encoding = currentTemplate.OutputDef.Encoding;
            dumpingOptions1.OutputDirPath = currentTemplate.OutputDef.OutputDirPath;
            dumpingOptions1.OutputFileName = currentTemplate.OutputDef.OutputFileName;
            dumpingOptions1.PredefinedEncoding = currentTemplate.OutputDef.PredefinedEncoding;

            dumpingScriptingOptions1.OneFileByTable = currentTemplate.ScriptOptDef.OneFileByTable;
            dumpingScriptingOptions1.MaxFileSize = currentTemplate.ScriptOptDef.MaxFileSize;
            dumpingScriptingOptions1.FileSizeType = currentTemplate.ScriptOptDef.FileSizeType;
            dumpingScriptingOptions1.AlwaysInsertColumnName = currentTemplate.ScriptOptDef.AlwaysInsertColumnName;
            dumpingScriptingOptions1.SortTable = currentTemplate.ScriptOptDef.SortTable;
            dumpingScriptingOptions1.HeaderIncludesExecutionDate = currentTemplate.ScriptOptDef.HeaderIncludesExecutionDate;
            dumpingScriptingOptions1.ExecutingBehaviour = currentTemplate.ScriptOptDef.ExecutingBehaviour;
            dumpingScriptingOptions1.SetIdentityOnOff = currentTemplate.ScriptOptDef.SetIdentityOnOff;
            dumpingScriptingOptions1.SetNoCountOnOption = currentTemplate.ScriptOptDef.SetNoCountOnOption;
            dumpingScriptingOptions1.IgnoreTimeInDateTime = currentTemplate.ScriptOptDef.IgnoreTimeInDateTime;
            dumpingScriptingOptions1.AlwaysInsertBrackets = currentTemplate.ScriptOptDef.AlwaysInsertBrackets;
            dumpingScriptingOptions1.SetGOEachNStatements = currentTemplate.ScriptOptDef.SetGOEachNStatements;
            // The progress panel is stopped only when the template has progress status turned on.
            if (currentTemplate.ConfigDef.EnableProgressStatus)
                processStatus1.Stop();

            // The false mode enables the options, Execute and the progress panel, leaving the
            // connector and menus as they are.
            EnableControls(false);
        }

        /// <summary>
        /// Reverse of FillInfoFromTemplate; it must run before saving or executing so the template
        /// matches what the user sees.
        /// </summary>
        private void FillTemplateFromControls()
        {
            currentTemplate.ConfigDef.EnableAcceleratorVersion = configOptions1.EnableAcceleratorVersion;
            currentTemplate.ConfigDef.EnableProgressStatus = configOptions1.EnableProgressStatus;
            currentTemplate.ConfigDef.FlushBufferFrequency = configOptions1.FlushBufferFrequency;

            // The selector's lists are written back as they stand, so the template's selection is
            // whatever the selector holds at this call.
            currentTemplate.DataDef.Tables = dumpingSelector1.Tables;
            currentTemplate.DataDef.Views = dumpingSelector1.Views;
            currentTemplate.DataDef.SqlQueries = dumpingSelector1.SqlQueries;

            currentTemplate.OutputDef.CustomOutputFileName = dumpingOptions1.CustomOutputFileName;
            currentTemplate.OutputDef.Encoding = dumpingOptions1.Encoding;
            currentTemplate.OutputDef.OutputDirPath = dumpingOptions1.OutputDirPath;
            currentTemplate.OutputDef.OutputFileName = dumpingOptions1.OutputFileName;
            currentTemplate.OutputDef.PredefinedEncoding = dumpingOptions1.PredefinedEncoding;

            currentTemplate.ScriptOptDef.OneFileByTable = dumpingScriptingOptions1.OneFileByTable;
            currentTemplate.ScriptOptDef.MaxFileSize = dumpingScriptingOptions1.MaxFileSize;
            currentTemplate.ScriptOptDef.FileSizeType = dumpingScriptingOptions1.FileSizeType;
            currentTemplate.ScriptOptDef.AlwaysInsertColumnName = dumpingScriptingOptions1.AlwaysInsertColumnName;
            currentTemplate.ScriptOptDef.SortTable = dumpingScriptingOptions1.SortTable;
            currentTemplate.ScriptOptDef.HeaderIncludesExecutionDate = dumpingScriptingOptions1.HeaderIncludesExecutionDate;
            currentTemplate.ScriptOptDef.ExecutingBehaviour = dumpingScriptingOptions1.ExecutingBehaviour;
            currentTemplate.ScriptOptDef.SetIdentityOnOff = dumpingScriptingOptions1.SetIdentityOnOff;
            currentTemplate.ScriptOptDef.SetNoCountOnOption = dumpingScriptingOptions1.SetNoCountOnOption;
            currentTemplate.ScriptOptDef.IgnoreTimeInDateTime = dumpingScriptingOptions1.IgnoreTimeInDateTime;
            currentTemplate.ScriptOptDef.AlwaysInsertBrackets = dumpingScriptingOptions1.AlwaysInsertBrackets;
            currentTemplate.ScriptOptDef.SetGOEachNStatements = this.dumpingScriptingOptions1.SetGOEachNStatements;
        }

        /// <summary>
        /// Dump is called on the UI thread, and the generator is disposed as soon as it returns.
        /// </summary>
        private void btnExecute_Click(object sender, EventArgs e)
        {
            try
            {
                // Controls are locked before the template is filled so the settings cannot change
                // between reading them and running.
                DisableControls(true);
                FillTemplateFromControls();
                // Read from the template just filled, so the progress setting on screen at click
                // time decides whether the panel starts.
                if (currentTemplate.ConfigDef.EnableProgressStatus)
                    processStatus1.Start();

                // A new generator is created for each run; the field keeps it reachable for
                // CancelProcess.
                sqlGen = new Generator(currentTemplate, CurrentVersion().ToString(), currentTitle());

                // The four handlers are attached to each new generator before Dump, so its
                // progress, messages, warnings and errors reach this form.
                sqlGen.OnDumpError += onError;
                sqlGen.OnDumpWarning += onWarning;
                sqlGen.OnMessaging += onMessaging;
                sqlGen.OnProgressStatusChange += OnProgressStatusChange;

                // Returns when the dump ends; an exception jumps to the catch below, which shows
                // the error, stops the progress panel and unlocks the form.
                sqlGen.Dump();
                sqlGen.Dispose();
                // onWarning or onError may already have called EnableControls(true) during the
                // run; a second call sets the same states again.
                EnableControls(true);
            }
            catch (Exception ex)
            {
                DisplayInfo(Language.Main_UnexpectedError + Environment.NewLine + ex.Message, DisplayTypes.Error);
                if (currentTemplate.ConfigDef.EnableProgressStatus)
                    processStatus1.Stop();
                // As in onWarning, the message stays visible past the DisplayInfo call below.
                showCopyright = false;
                EnableControls(true);
            }
            DisplayInfo(string.Empty, DisplayTypes.None);
        }

        public void OnProgressStatusChange(object sender, ProgressStatusEventArgs e)
        {
            // The direct cast throws for a sender of any other type; the null check covers only a
            // null sender.
            ProgressStatus s = (ProgressStatus)sender;
            if (s != null)
            {
                processStatus1.ElapsedTime = s.ElapsedTime;
                processStatus1.ItemName = s.CurrentItem;
                processStatus1.ItemPercentage = s.CurrentItemPercentage;
                processStatus1.TotalPercentage = s.CurrentGlobalPercentage;
                // With CurrentGlobalPercentage 42 the title reads "42 % - " followed by the
                // localized title; InitializeLabels puts the plain title back on the next language
                // change.
                this.Text = s.CurrentGlobalPercentage + " % - " + Language.Main_Title;
            }
        }

        public void onMessaging(object sender, MessagingEventArgs e)
        {
            // Set before displaying so that a DisplayTypes.None message from here is not swallowed
            // by the guard in DisplayInfo.
            showCopyright = true;
            // Code -1 shows the text in the neutral style, codes above zero as an error, and zero
            // or any other negative code as a plain message.
            if (e.Code == -1)
                DisplayInfo(e.Message, DisplayTypes.None);
            else
                if (e.Code > 0)
                    DisplayInfo(e.Message, DisplayTypes.Error);
                else
                    DisplayInfo(e.Message, DisplayTypes.Message);
        }

        public void onWarning(object sender, DumpErrorEventArgs e)
        {
            DisplayInfo(e.Message.Replace(Environment.NewLine, " "), DisplayTypes.Warning);
            if (currentTemplate.ConfigDef.EnableProgressStatus)
                processStatus1.Stop();

            // Clearing showCopyright keeps this warning visible when btnExecute_Click later calls
            // DisplayInfo with DisplayTypes.None.
            showCopyright = false;
            // A warning unlocks the form at once, hiding Cancel and enabling the connector and
            // menus again.
            EnableControls(true);
        }

        public void onError(object sender, DumpErrorEventArgs e)
        {
            if (currentTemplate.ConfigDef.EnableProgressStatus)
                processStatus1.Stop();

            // Unlike a warning, the error goes to a modal message box with an empty caption, and
            // lbInfo keeps its current text.
            MessageBox.Show(e.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            showCopyright = false;
            EnableControls(true);
        }

        /// <summary>
        /// Chooses the lbInfo colours in DisplayInfo; None also marks the calls that DisplayInfo
        /// skips while showCopyright is false.
        /// </summary>
        private enum DisplayTypes
        {
            None,
            Message,
            Warning,
            Error
        }

        private void DisplayInfo(string message, DisplayTypes type)
        {
            // Only None calls are ever skipped; Message, Warning and Error calls are always shown.
            if (!showCopyright && type == DisplayTypes.None)
                return;
              
            switch (type)
            {
                case DisplayTypes.Message:
                    lbInfo.BackColor = SystemColors.ControlDarkDark;
                    lbInfo.ForeColor = SystemColors.Control;
                    break;
                case DisplayTypes.Warning:
                    lbInfo.BackColor = System.Drawing.Color.Maroon;
                    lbInfo.ForeColor = SystemColors.Control;
                    break;
                case DisplayTypes.Error:
                    lbInfo.BackColor = System.Drawing.Color.Red;
                    lbInfo.ForeColor = SystemColors.Control;
                    break;
                default:
                    lbInfo.BackColor = SystemColors.Control;
                    lbInfo.ForeColor = SystemColors.ControlText;
                    break;
            }

            if (String.IsNullOrEmpty(message))
                lbInfo.Text = currentCopyright();
            else
                lbInfo.Text = message.Replace(Environment.NewLine, " ");
            // Forces an immediate repaint so the text appears even while the UI thread is busy.
            lbInfo.Refresh();
        }

        private void englishToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The empty name gives the invariant culture, whose Name is empty, so RefreshControls
            // ticks English and resource lookup falls back to the default resources.
            CultureInfo cultureInfo = new CultureInfo("");
            Thread.CurrentThread.CurrentCulture = cultureInfo;
            Thread.CurrentThread.CurrentUICulture = cultureInfo;
            RefreshControls();
        }

        private void portuguesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Exactly "pt-PT", the one name RefreshControls treats as Portuguese.
            CultureInfo cultureInfo = new CultureInfo("pt-PT");
            Thread.CurrentThread.CurrentCulture = cultureInfo;
            Thread.CurrentThread.CurrentUICulture = cultureInfo;
            RefreshControls();
        }

        private void InitializeLabels()
        {
            // Setting the window title also replaces any progress percentage
            // OnProgressStatusChange wrote into it.
            this.Text = Language.Main_Title;
            this.fileToolStripMenuItem.Text = Language.Main_fileToolStripMenuItem;
            this.openSettingsToolStripMenuItem.Text = Language.Main_openSettingsToolStripMenuItem;
            this.saveSettingsToolStripMenuItem.Text = Language.Main_saveSettingsToolStripMenuItem;
            this.exitToolStripMenuItem.Text = Language.Main_exitToolStripMenuItem;
            this.toolsToolStripMenuItem.Text = Language.Main_toolsToolStripMenuItem;
            this.preferencesToolStripMenuItem.Text = Language.Main_preferencesToolStripMenuItem;
            this.helpToolStripMenuItem.Text = Language.Main_helpToolStripMenuItem;
            this.checkUpdatesToolStripMenuItem.Text = Language.Main_checkUpdatesToolStripMenuItem;
            this.aboutToolStripMenuItem.Text = Language.Main_aboutToolStripMenuItem;
            this.languageToolStripMenuItem.Text = Language.Main_languageToolStripMenuItem;
            this.englishToolStripMenuItem.Text = Language.Main_englishToolStripMenuItem;
            this.portuguesToolStripMenuItem.Text = Language.Main_portuguesToolStripMenuItem;
        }

        /// <summary>
        /// Stops the generator and unlocks the connector and menus that were locked for the run.
        /// </summary>
        private void btnCancelProcess_Click(object sender, EventArgs e)
        {
            // The cancelling text is painted before Stop runs, because DisplayInfo refreshes
            // lbInfo at once.
            DisplayInfo(Language.Main_Cancelling, DisplayTypes.Message);
            CancelProcess();
            // Unlocks the connector and menus and hides Cancel; the progress panel is left as it
            // was.
            EnableControls(true);
            DisplayInfo(string.Empty, DisplayTypes.None);
        }

        /// <summary>
        /// Does nothing when no run has been started.
        /// </summary>
        private void CancelProcess()
        {
            if (sqlGen != null)
                sqlGen.Stop();
        }

        #endregion Private Methods

        #region Windows Form Designer generated code

        /// <summary>
        /// Container for designer components; the Dispose override below releases it with the form.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private Bririvo.UI.Controls.SqlConnector sqlConnector1;
        private SQLDumper.UI.Controls.DumpingSelector dumpingSelector1;
        private SQLDumper.UI.Controls.DumpingOptions dumpingOptions1;
        private SQLDumper.UI.Controls.ProcessStatus processStatus1;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem openSettingsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem saveSettingsToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem exitToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem helpToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem checkUpdatesToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem aboutToolStripMenuItem;
        private System.Windows.Forms.Label lbInfo;
        private SQLDumper.UI.Controls.DumpingScriptingOptions dumpingScriptingOptions1;
        internal System.Windows.Forms.Button btnExecute;
        private System.Windows.Forms.Panel pnlInclude;
        private System.Windows.Forms.ToolStripMenuItem toolsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem preferencesToolStripMenuItem;
        private SQLDumper.UI.Controls.ConfigOptions configOptions1;
        private System.Windows.Forms.ToolStripMenuItem languageToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem englishToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem portuguesToolStripMenuItem;
        private System.Windows.Forms.Button btnCancelProcess;

        protected override void Dispose(bool disposing)
        {
            // The child controls in Controls are disposed by the base Form; this override adds the
            // components container.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Execute and Cancel share one location and size, so whichever is visible covers the
        /// other; pnlInclude starts hidden with zero size, and the Controls.Add order at the end is
        /// the order OpenControl and OnCloseControl walk. The option values set here are the
        /// defaults the constructor copies into the template unless the stored settings change
        /// them.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.openSettingsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.saveSettingsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.exitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.preferencesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.languageToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.englishToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.portuguesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.helpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.checkUpdatesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.aboutToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.lbInfo = new System.Windows.Forms.Label();
            this.btnExecute = new System.Windows.Forms.Button();
            this.pnlInclude = new System.Windows.Forms.Panel();
            this.configOptions1 = new SQLDumper.UI.Controls.ConfigOptions();
            this.dumpingScriptingOptions1 = new SQLDumper.UI.Controls.DumpingScriptingOptions();
            this.processStatus1 = new SQLDumper.UI.Controls.ProcessStatus();
            this.dumpingOptions1 = new SQLDumper.UI.Controls.DumpingOptions();
            this.dumpingSelector1 = new SQLDumper.UI.Controls.DumpingSelector();
            this.sqlConnector1 = new Bririvo.UI.Controls.SqlConnector();
            this.btnCancelProcess = new System.Windows.Forms.Button();
            this.menuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileToolStripMenuItem,
            this.toolsToolStripMenuItem,
            this.languageToolStripMenuItem,
            this.helpToolStripMenuItem});
            this.menuStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow;
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System;
            this.menuStrip1.Size = new System.Drawing.Size(825, 24);
            this.menuStrip1.TabIndex = 12;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // fileToolStripMenuItem
            // 
            this.fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.openSettingsToolStripMenuItem,
            this.saveSettingsToolStripMenuItem,
            this.toolStripSeparator1,
            this.exitToolStripMenuItem});
            this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            this.fileToolStripMenuItem.Size = new System.Drawing.Size(37, 20);
            this.fileToolStripMenuItem.Text = "File";
            // 
            // openSettingsToolStripMenuItem
            // 
            this.openSettingsToolStripMenuItem.Name = "openSettingsToolStripMenuItem";
            this.openSettingsToolStripMenuItem.Size = new System.Drawing.Size(153, 22);
            this.openSettingsToolStripMenuItem.Text = "Load Template";
            this.openSettingsToolStripMenuItem.Click += new System.EventHandler(this.openSettingsToolStripMenuItem_Click);
            // 
            // saveSettingsToolStripMenuItem
            // 
            this.saveSettingsToolStripMenuItem.Name = "saveSettingsToolStripMenuItem";
            this.saveSettingsToolStripMenuItem.Size = new System.Drawing.Size(153, 22);
            this.saveSettingsToolStripMenuItem.Text = "Save Template";
            this.saveSettingsToolStripMenuItem.Click += new System.EventHandler(this.saveSettingsToolStripMenuItem_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(150, 6);
            // 
            // exitToolStripMenuItem
            // 
            this.exitToolStripMenuItem.Name = "exitToolStripMenuItem";
            this.exitToolStripMenuItem.Size = new System.Drawing.Size(153, 22);
            this.exitToolStripMenuItem.Text = "Exit";
            this.exitToolStripMenuItem.Click += new System.EventHandler(this.exitToolStripMenuItem_Click);
            // 
            // toolsToolStripMenuItem
            // 
            this.toolsToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.preferencesToolStripMenuItem});
            this.toolsToolStripMenuItem.Name = "toolsToolStripMenuItem";
            this.toolsToolStripMenuItem.Size = new System.Drawing.Size(61, 20);
            this.toolsToolStripMenuItem.Text = "Options";
            // 
            // preferencesToolStripMenuItem
            // 
            this.preferencesToolStripMenuItem.Name = "preferencesToolStripMenuItem";
            this.preferencesToolStripMenuItem.Size = new System.Drawing.Size(135, 22);
            this.preferencesToolStripMenuItem.Text = "Preferences";
            this.preferencesToolStripMenuItem.Click += new System.EventHandler(this.preferencesToolStripMenuItem_Click);
            // 
            // languageToolStripMenuItem
            // 
            this.languageToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.englishToolStripMenuItem,
            this.portuguesToolStripMenuItem});
            this.languageToolStripMenuItem.Name = "languageToolStripMenuItem";
            this.languageToolStripMenuItem.Size = new System.Drawing.Size(71, 20);
            this.languageToolStripMenuItem.Text = "Language";
            // 
            // englishToolStripMenuItem
            // 
            this.englishToolStripMenuItem.Name = "englishToolStripMenuItem";
            this.englishToolStripMenuItem.Size = new System.Drawing.Size(128, 22);
            this.englishToolStripMenuItem.Text = "English";
            this.englishToolStripMenuItem.Click += new System.EventHandler(this.englishToolStripMenuItem_Click);
            // 
            // portuguesToolStripMenuItem
            // 
            this.portuguesToolStripMenuItem.Name = "portuguesToolStripMenuItem";
            this.portuguesToolStripMenuItem.Size = new System.Drawing.Size(128, 22);
            this.portuguesToolStripMenuItem.Text = "Português";
            this.portuguesToolStripMenuItem.Click += new System.EventHandler(this.portuguesToolStripMenuItem_Click);
            // 
            // helpToolStripMenuItem
            // 
            this.helpToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.checkUpdatesToolStripMenuItem,
            this.aboutToolStripMenuItem});
            this.helpToolStripMenuItem.Name = "helpToolStripMenuItem";
            this.helpToolStripMenuItem.Size = new System.Drawing.Size(44, 20);
            this.helpToolStripMenuItem.Text = "Help";
            // 
            // checkUpdatesToolStripMenuItem
            // 
            this.checkUpdatesToolStripMenuItem.Name = "checkUpdatesToolStripMenuItem";
            this.checkUpdatesToolStripMenuItem.Size = new System.Drawing.Size(153, 22);
            this.checkUpdatesToolStripMenuItem.Text = "Check Updates";
            this.checkUpdatesToolStripMenuItem.Click += new System.EventHandler(this.checkUpdatesToolStripMenuItem_Click);
            // 
            // aboutToolStripMenuItem
            // 
            this.aboutToolStripMenuItem.Name = "aboutToolStripMenuItem";
            this.aboutToolStripMenuItem.Size = new System.Drawing.Size(153, 22);
            this.aboutToolStripMenuItem.Text = "About";
            this.aboutToolStripMenuItem.Click += new System.EventHandler(this.aboutToolStripMenuItem_Click);
            // 
            // lbInfo
            // 
            this.lbInfo.BackColor = System.Drawing.SystemColors.ControlDarkDark;
            this.lbInfo.ForeColor = System.Drawing.SystemColors.Control;
            this.lbInfo.Location = new System.Drawing.Point(12, 647);
            this.lbInfo.Name = "lbInfo";
            this.lbInfo.Padding = new System.Windows.Forms.Padding(2);
            this.lbInfo.Size = new System.Drawing.Size(800, 20);
            this.lbInfo.TabIndex = 13;
            // 
            // btnExecute
            // 
            this.btnExecute.Location = new System.Drawing.Point(728, 546);
            this.btnExecute.Name = "btnExecute";
            this.btnExecute.Size = new System.Drawing.Size(85, 20);
            this.btnExecute.TabIndex = 17;
            this.btnExecute.Text = "Execute";
            this.btnExecute.UseVisualStyleBackColor = true;
            this.btnExecute.Click += new System.EventHandler(this.btnExecute_Click);
            // 
            // pnlInclude
            // 
            this.pnlInclude.AutoSize = true;
            this.pnlInclude.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.pnlInclude.Location = new System.Drawing.Point(803, 27);
            this.pnlInclude.Name = "pnlInclude";
            this.pnlInclude.Size = new System.Drawing.Size(0, 0);
            this.pnlInclude.TabIndex = 1;
            this.pnlInclude.Visible = false;
            // 
            // configOptions1
            // 
            this.configOptions1.EnableAcceleratorVersion = true;
            this.configOptions1.EnableProgressStatus = false;
            this.configOptions1.FlushBufferFrequency = 750L;
            this.configOptions1.Location = new System.Drawing.Point(9, 279);
            this.configOptions1.Margin = new System.Windows.Forms.Padding(0);
            this.configOptions1.Name = "configOptions1";
            this.configOptions1.Size = new System.Drawing.Size(807, 41);
            this.configOptions1.TabIndex = 19;
            // 
            // dumpingScriptingOptions1
            // 
            this.dumpingScriptingOptions1.AlwaysInsertBrackets = false;
            this.dumpingScriptingOptions1.AlwaysInsertColumnName = false;
            this.dumpingScriptingOptions1.ExecutingBehaviour = SQLDumper.Templates.ScriptingOptionsDef.ScriptingBehaviour.AddAllRecords;
            this.dumpingScriptingOptions1.FileSizeType = SQLDumper.Core.Types.SizeType.MegaBytes;
            this.dumpingScriptingOptions1.HeaderIncludesExecutionDate = true;
            this.dumpingScriptingOptions1.IgnoreTimeInDateTime = false;
            this.dumpingScriptingOptions1.Location = new System.Drawing.Point(9, 318);
            this.dumpingScriptingOptions1.MaxFileSize = 50;
            this.dumpingScriptingOptions1.Name = "dumpingScriptingOptions1";
            this.dumpingScriptingOptions1.OneFileByTable = false;
            this.dumpingScriptingOptions1.SetGOEachNStatements = 1000;
            this.dumpingScriptingOptions1.SetIdentityOnOff = false;
            this.dumpingScriptingOptions1.SetNoCountOnOption = false;
            this.dumpingScriptingOptions1.Size = new System.Drawing.Size(807, 133);
            this.dumpingScriptingOptions1.SortTable = true;
            this.dumpingScriptingOptions1.TabIndex = 14;
            // 
            // processStatus1
            // 
            this.processStatus1.Location = new System.Drawing.Point(9, 561);
            this.processStatus1.Name = "processStatus1";
            this.processStatus1.Size = new System.Drawing.Size(807, 85);
            this.processStatus1.TabIndex = 3;
            // 
            // dumpingOptions1
            // 
            this.dumpingOptions1.CustomOutputFileName = false;
            this.dumpingOptions1.Encoding = "";
            this.dumpingOptions1.Location = new System.Drawing.Point(9, 452);
            this.dumpingOptions1.Name = "dumpingOptions1";
            this.dumpingOptions1.OutputDirPath = "";
            this.dumpingOptions1.OutputFileName = "";
            this.dumpingOptions1.PredefinedEncoding = Bririvo.Core.Types.EncodingTypes.ANSIDefault;
            this.dumpingOptions1.Size = new System.Drawing.Size(807, 90);
            this.dumpingOptions1.TabIndex = 2;
            // 
            // dumpingSelector1
            // 
            this.dumpingSelector1.Location = new System.Drawing.Point(9, 92);
            this.dumpingSelector1.Margin = new System.Windows.Forms.Padding(0);
            this.dumpingSelector1.Name = "dumpingSelector1";
            this.dumpingSelector1.Size = new System.Drawing.Size(807, 185);
            this.dumpingSelector1.SqlQueries = null;
            this.dumpingSelector1.TabIndex = 1;
            this.dumpingSelector1.Tables = null;
            this.dumpingSelector1.Views = null;
            // 
            // sqlConnector1
            // 
            this.sqlConnector1.AuthenticationMethod = "SQL Server Authentication";
            this.sqlConnector1.DatabaseName = "";
            this.sqlConnector1.EnableMessaging = false;
            this.sqlConnector1.Location = new System.Drawing.Point(9, 22);
            this.sqlConnector1.Login = "";
            this.sqlConnector1.Name = "sqlConnector1";
            this.sqlConnector1.OnClose = null;
            this.sqlConnector1.OnDatabaseChange = null;
            this.sqlConnector1.OnDisconnect = null;
            this.sqlConnector1.OnMessaging = null;
            this.sqlConnector1.Password = "";
            this.sqlConnector1.ServerName = "";
            this.sqlConnector1.Size = new System.Drawing.Size(807, 70);
            this.sqlConnector1.TabIndex = 0;
            // 
            // btnCancelProcess
            // 
            this.btnCancelProcess.Location = new System.Drawing.Point(728, 546);
            this.btnCancelProcess.Name = "btnCancelProcess";
            this.btnCancelProcess.Size = new System.Drawing.Size(85, 20);
            this.btnCancelProcess.TabIndex = 20;
            this.btnCancelProcess.Text = "Cancel";
            this.btnCancelProcess.UseVisualStyleBackColor = true;
            this.btnCancelProcess.Visible = false;
            this.btnCancelProcess.Click += new System.EventHandler(this.btnCancelProcess_Click);
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(825, 670);
            this.Controls.Add(this.btnCancelProcess);
            this.Controls.Add(this.configOptions1);
            this.Controls.Add(this.pnlInclude);
            this.Controls.Add(this.btnExecute);
            this.Controls.Add(this.dumpingScriptingOptions1);
            this.Controls.Add(this.lbInfo);
            this.Controls.Add(this.menuStrip1);
            this.Controls.Add(this.processStatus1);
            this.Controls.Add(this.dumpingOptions1);
            this.Controls.Add(this.dumpingSelector1);
            this.Controls.Add(this.sqlConnector1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MainMenuStrip = this.menuStrip1;
            this.MaximizeBox = false;
            this.Name = "MainForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "SQL Server Dumper";
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.Main_FormClosed);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Main_FormClosing);
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

    }
}
