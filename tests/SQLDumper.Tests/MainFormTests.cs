/*
 * Runs the main window's jobs end to end against the shared SQL Server fixture, driving it by
 * control and menu names through the Ui helper, which clicks, types and answers message boxes and
 * file dialogs. Each test gets its own temporary output folder and freshly reset settings with the
 * update check off. Dispose closes every open form, resets settings, restores the thread cultures
 * and deletes the folder. Tests connect, pick objects and options, run the dump and then check the
 * written files, the labels and which controls are enabled.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using System.Windows.Forms;
using Bririvo.UI.Controls;
using SQLDumper.Core.Structure;
using SQLDumper.Properties;
using SQLDumper.UI.Controls;
using SQLDumper.UI.Resources;
using SQLDumper.UserControls;
using Xunit;

namespace SQLDumper.Tests
{
    /// <summary>
    /// The main window's jobs, run through its menu items and buttons as the form joins them.
    /// Settings written here are reset afterwards.
    /// </summary>
    [Collection("SqlServer")]
    public class MainFormTests : IDisposable
    {
        /// <summary>
        /// Captured when the test starts; Dispose writes it back to both CurrentCulture and
        /// CurrentUICulture after the language test has changed them.
        /// </summary>
        private readonly CultureInfo culture = Thread.CurrentThread.CurrentUICulture;
        private readonly SqlServerFixture server;
        /// <summary>
        /// A new GUID in "N" form (32 hex digits, no hyphens) gives every test instance its own
        /// output folder.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));

        public MainFormTests(SqlServerFixture server)
        {
            this.server = server;
            Directory.CreateDirectory(folder);
            Settings.Default.Reset();
            // Forms opened by the other tests start without the update check, which the start-up
            // test switches on itself.
            Settings.Default.CheckForUpdate = false;
        }

        public void Dispose()
        {
            // ToList takes a copy first, because disposing a form removes it from
            // Application.OpenForms while the loop is still walking it.
            foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
                form.Dispose();
            Settings.Default.Reset();
            Thread.CurrentThread.CurrentCulture = Thread.CurrentThread.CurrentUICulture = culture;
            Directory.Delete(folder, true);
        }

        private static MainForm Open()
        {
            // Show, then DoEvents, so the form's load handlers and queued messages run before any
            // assertion reads its controls.
            MainForm form = new MainForm();
            form.Show();
            Application.DoEvents();
            return form;
        }

        /// <summary>
        /// With no password, the fixture's credentials are used and the Sample database is chosen.
        /// With a given password (a wrong one in the login test), no database is picked, because
        /// the database list is expected to stay hidden.
        /// </summary>
        private MainForm Connected(string password = null)
        {
            MainForm form = Open();
            SqlConnector connector = Ui.Find<SqlConnector>(form, "sqlConnector1");
            connector.ServerName = server.Server;
            connector.Login = server.Login;
            connector.Password = password ?? server.Password;
            Ui.Click(form, "btnConnect");
            if (password == null)
            {
                Ui.Find<ComboBox>(form, "dbSelector").SelectedValue = "Sample";
                Application.DoEvents();
            }
            return form;
        }

        /// <summary>
        /// Customers (TOP 2), Orders of customer 2 without Region, the view and a custom query on
        /// Employees, one file per table into the test folder.
        /// </summary>
        private void Select(MainForm form)
        {
            // Each table is selected in the full list and moved with the single-item button.
            ListBox all = Ui.Find<ListBox>(form, "lstAllTables");
            foreach (string table in new[] { "dbo.Customers", "dbo.Orders" })
            {
                all.SelectedItem = table;
                Ui.Click(form, "ChooseOneTable");
            }
            ListBox chosen = Ui.Find<ListBox>(form, "lstTablesSelection");
            // Clearing first leaves only one chosen table selected, so the TOP value and the later
            // column edits apply to that table alone.
            chosen.ClearSelected();
            chosen.SelectedItem = "dbo.Customers";
            Ui.Type(form, "txtTop", "2");
            chosen.ClearSelected();
            chosen.SelectedItem = "dbo.Orders";
            CheckedListBox columns = Ui.Find<CheckedListBox>(form, "chkColumnTableSelection");
            columns.SelectedItem = "Region";
            // Unchecking Region leaves it out of the Orders dump, and selecting CustomerId next
            // makes the typed "= 2" that column's filter.
            columns.SetItemChecked(columns.SelectedIndex, false);
            columns.SelectedItem = "CustomerId";
            Ui.Type(form, "txtTableWhereClause", "= 2");

            // Tab 1 holds the views and tab 2 the custom queries; the query is added as a new row,
            // named after the table it reads.
            Ui.Find<TabControl>(form, "tabSelector").SelectedIndex = 1;
            Ui.Find<ListBox>(form, "lstAllViews").SelectedIndex = 0;
            Ui.Click(form, "chooseOneView");
            Ui.Find<TabControl>(form, "tabSelector").SelectedIndex = 2;
            Ui.Click(form, "btnAddRow");
            Ui.Find<TextBox>(form, "txtTableName").Text = "dbo.Employees";
            Ui.Find<TextBox>(form, "txtSQLQuery").Text = "SELECT EmployeeId, Name FROM dbo.Employees WHERE EmployeeId > 1";
            Ui.Click(form, "btnNewQueryOk");

            Ui.Find<DumpingScriptingOptions>(form, "dumpingScriptingOptions1").OneFileByTable = true;
            Ui.Find<DumpingOptions>(form, "dumpingOptions1").OutputDirPath = folder;
        }

        private string[] Written()
        {
            // Sorted names only, so tests can compare against a fixed ordered list.
            return Directory.GetFiles(folder).Select(Path.GetFileName).OrderBy(n => n).ToArray();
        }

        private static void Menu(Form form, string name)
        {
            // Searches the drop-down items of every top-level menu; Single throws unless exactly
            // one item has the name, and the Cast throws if a top-level item is not a menu item.
            form.MainMenuStrip.Items.Cast<ToolStripMenuItem>().SelectMany(m => m.DropDownItems.Cast<ToolStripItem>()).Single(i => i.Name == name).PerformClick();
            Application.DoEvents();
        }

        private static Panel Overlay(Form form)
        {
            // The panel that shows the about box, the update check and the preferences over the
            // disabled window.
            return Ui.Find<Panel>(form, "pnlInclude");
        }

        [Fact]
        public void ConnectListsDatabasesFillsTablesAndDisconnectClears()
        {
            // A failed login shows the server's error in the info label and keeps the database
            // selector hidden.
            MainForm form = Connected("wrong");
            Assert.Contains("Login failed for user 'sa'", Ui.Find<Label>(form, "lbInfo").Text);
            Assert.False(Ui.Find<ComboBox>(form, "dbSelector").Visible);
            form.Dispose();

            form = Connected();
            Assert.Contains("Sample", Ui.Find<ComboBox>(form, "dbSelector").Items.Cast<System.Data.DataRowView>().Select(r => r["dbname"]));
            ListBox all = Ui.Find<ListBox>(form, "lstAllTables");
            // The table name containing a space is listed in brackets.
            Assert.Equal(new object[] { "dbo.[Order Lines]", "dbo.Customers", "dbo.Employees", "dbo.Orders" }, all.Items.Cast<object>());
            Assert.Equal(new object[] { "dbo.CustomerOrders" }, Ui.Find<ListBox>(form, "lstAllViews").Items.Cast<object>());
            Assert.True(Ui.Find<Control>(form, "dumpingSelector1").Enabled);
            Assert.True(Ui.Find<Button>(form, "btnExecute").Enabled);

            DumpingScriptingOptions options = Ui.Find<DumpingScriptingOptions>(form, "dumpingScriptingOptions1");
            // Set before disconnecting to show that options survive a disconnect and reconnect;
            // the value 7 is read back at the end.
            options.MaxFileSize = 7;
            Ui.Click(form, "btnDisconnect");
            Assert.Empty(all.Items);
            Assert.False(Ui.Find<Control>(form, "dumpingSelector1").Enabled);
            Assert.False(Ui.Find<Button>(form, "btnExecute").Enabled);
            Ui.Click(form, "btnConnect");
            Ui.Find<ComboBox>(form, "dbSelector").SelectedValue = "Sample";
            Assert.Equal(4, all.Items.Count);
            Assert.Equal(7, options.MaxFileSize);
        }

        [Fact]
        public void ExecuteWritesTheChosenObjectsWithTheChosenOptions()
        {
            MainForm form = Connected();
            Select(form);
            Ui.Click(form, "btnExecute");

            // One file per object, named database.schema.object.sql; the view and the custom query
            // each get one too.
            Assert.Equal(new[] { "Sample.dbo.CustomerOrders.sql", "Sample.dbo.Customers.sql", "Sample.dbo.Employees.sql", "Sample.dbo.Orders.sql" }, Written());
            string customers = File.ReadAllText(Path.Combine(folder, "Sample.dbo.Customers.sql"));
            Assert.Contains("'OBR  '", customers);
            Assert.DoesNotContain("'ZOE  '", customers);
            string orders = File.ReadAllText(Path.Combine(folder, "Sample.dbo.Orders.sql"));
            // The column list lacks Region, and only rows of customer 2 appear; order 10248 is
            // expected to be filtered out.
            Assert.Contains("INSERT INTO dbo.Orders (OrderId, CustomerId, EmployeeId, OrderDate, ShipTime, PlacedAt) VALUES (10249, 2,", orders);
            Assert.DoesNotContain("10248", orders);
            string employees = File.ReadAllText(Path.Combine(folder, "Sample.dbo.Employees.sql"));
            Assert.Contains("Bruno Costa", employees);
            // The custom query's WHERE EmployeeId > 1 keeps Ana Silva out and Bruno Costa in.
            Assert.DoesNotContain("Ana Silva", employees);
            Assert.Equal("100 %", Ui.Find<Label>(form, "lbl_percent").Text);
            Assert.True(Ui.Find<Control>(form, "sqlConnector1").Enabled);

            // A run that cannot start gives the window back as well.
            DumpingOptions output = Ui.Find<DumpingOptions>(form, "dumpingOptions1");
            output.PredefinedEncoding = Bririvo.Core.Types.EncodingTypes.Other;
            // An encoding name that cannot be resolved makes the next run fail before writing, so
            // the test checks that the error shows and the controls come back enabled.
            output.Encoding = "no-such-encoding";
            Ui.Click(form, "btnExecute");
            Assert.StartsWith(Language.Main_UnexpectedError, Ui.Find<Label>(form, "lbInfo").Text);
            Assert.True(Ui.Find<Button>(form, "btnExecute").Enabled);
            Assert.True(Ui.Find<Control>(form, "sqlConnector1").Enabled);
            Assert.True(form.MainMenuStrip.Items[0].Enabled);
        }

        [Fact]
        public void CancelStopsARunningDump()
        {
            MainForm form = Connected();
            // Choosing all tables raises a message box, which is answered OK.
            Ui.AnswerMessageBox("OK", () => Ui.Click(form, "chooseAllTables"));
            Ui.Find<DumpingScriptingOptions>(form, "dumpingScriptingOptions1").OneFileByTable = true;
            Ui.Find<DumpingOptions>(form, "dumpingOptions1").OutputDirPath = folder;
            Button cancel = Ui.Find<Button>(form, "btnCancelProcess");
            // A Windows Forms timer ticks on the UI thread only while messages are pumped during
            // the run. It clicks Cancel once, after the button is visible and the first file
            // exists, and stops itself first so it fires only once.
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 1 };
            timer.Tick += delegate { if (cancel.Visible && Written().Length > 0) { timer.Stop(); cancel.PerformClick(); } };
            timer.Start();
            Ui.Click(form, "btnExecute");
            timer.Dispose();

            // At least one file was written before Cancel, and fewer than the four tables, so the
            // run stopped early.
            Assert.InRange(Written().Length, 1, 3);
            Assert.False(cancel.Visible);
            Assert.True(Ui.Find<Control>(form, "sqlConnector1").Enabled);
            Assert.True(form.MainMenuStrip.Enabled);
        }

        [Fact]
        public void SavedTemplateLoadsBackConnectionSelectionAndOptions()
        {
            MainForm form = Connected();
            Select(form);
            string template = Path.Combine(folder, "dump.xml");
            Ui.AnswerFileDialog(template, () => Menu(form, "saveSettingsToolStripMenuItem"));
            Assert.Contains("<table name=\"dbo.Orders\">", File.ReadAllText(template));
            Ui.Click(form, "btnDisconnect");
            // Disconnecting and flipping OneFileByTable make sure the loaded template, not
            // leftover state, restores the connection and that option.
            Ui.Find<DumpingScriptingOptions>(form, "dumpingScriptingOptions1").OneFileByTable = false;

            Ui.AnswerFileDialog(template, () => Menu(form, "openSettingsToolStripMenuItem"));
            Assert.Equal("Sample", Ui.Find<ComboBox>(form, "dbSelector").SelectedValue);
            Assert.Equal(new object[] { "dbo.Customers", "dbo.Orders" }, Ui.Find<ListBox>(form, "lstTablesSelection").Items.Cast<object>());
            Assert.Equal(new object[] { "dbo.CustomerOrders" }, Ui.Find<ListBox>(form, "lstViewsSelection").Items.Cast<object>());
            DumpingSelector selector = Ui.Find<DumpingSelector>(form, "dumpingSelector1");
            Table orders = selector.Tables.Single(t => t.BigName == "dbo.Orders");
            Assert.Equal("= 2", orders.FindColumn("CustomerId").WhereClause);
            Assert.False(orders.FindColumn("Region").Checked);
            Assert.Equal(2, selector.Tables.Single(t => t.BigName == "dbo.Customers").Top);
            Assert.Equal("dbo.Employees", selector.SqlQueries.Single().TableName);
            Assert.True(Ui.Find<DumpingScriptingOptions>(form, "dumpingScriptingOptions1").OneFileByTable);
            Assert.True(Ui.Find<Button>(form, "btnExecute").Enabled);
        }

        [Fact]
        public void StartShowsEnglishLabelsCopyrightAndTheUpdatePanel()
        {
            // These locals hide the folder and server fields within this test; the folder is
            // served by a local update server whose version file reports a higher version.
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(folder, "files"));
            File.WriteAllText(Path.Combine(folder, "files/version.txt"), "99.0.0.0");
            int port;
            Process server = Ui.StartUpdateServer(folder, out port);
            IWebProxy proxy = WebRequest.DefaultWebProxy;
            // Routing the default web proxy to the local server sends the update request there.
            WebRequest.DefaultWebProxy = new WebProxy("127.0.0.1", port);
            try
            {
                Settings.Default.CheckForUpdate = true;
                MainForm form = Open();
                Assert.Equal("File", form.MainMenuStrip.Items[0].Text);
                Assert.Equal(new AboutBox().AssemblyCopyright, Ui.Find<Label>(form, "lbInfo").Text);
                Assert.True(Overlay(form).Visible);
                // While the update panel is open the connector is disabled; closing it enables the
                // connector, while the selector stays disabled because no database is connected.
                Assert.False(Ui.Find<Control>(form, "sqlConnector1").Enabled);
                Assert.Equal(string.Format(Language.CheckUpdate_AvailableVersion, "99.0.0.0", "http://updates.example/"),
                    Ui.Find<Label>(Overlay(form), "lbl_check_update").Text);

                Ui.Click(form, "btnClosePanel");
                Assert.False(Overlay(form).Visible);
                Assert.True(Ui.Find<Control>(form, "sqlConnector1").Enabled);
                Assert.False(Ui.Find<Control>(form, "dumpingSelector1").Enabled);
            }
            finally
            {
                WebRequest.DefaultWebProxy = proxy;
                server.Kill();
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void AboutAndCheckUpdatesOpenOverTheDisabledWindowAndCloseBack()
        {
            MainForm form = Open();
            Menu(form, "aboutToolStripMenuItem");
            Assert.True(Overlay(form).Visible);
            // The about panel disables the main menu until OK closes it.
            Assert.False(form.MainMenuStrip.Enabled);
            Assert.Equal(new AboutBox().AssemblyVersion, Ui.Find<Label>(Overlay(form), "lbVersion").Text);
            Ui.Click(form, "btnOk");
            Assert.False(Overlay(form).Visible);
            Assert.True(form.MainMenuStrip.Enabled);

            Menu(form, "checkUpdatesToolStripMenuItem");
            Assert.True(Overlay(form).Visible);
            // The update check is started from the menu even though the setting is off; only a
            // non-empty result is required, whatever the check returns.
            Assert.NotEqual(string.Empty, Ui.Find<Label>(Overlay(form), "lbl_check_update").Text);
            Ui.Click(form, "btnClosePanel");
            Assert.False(Overlay(form).Visible);
            Assert.True(Ui.Find<Control>(form, "sqlConnector1").Enabled);
        }

        [Fact]
        public void LanguageSwitchesLabelsAndIsKeptAfterExit()
        {
            MainForm form = Open();
            Menu(form, "portuguesToolStripMenuItem");
            // Language resources follow CurrentUICulture, so this reads the Portuguese text after
            // the switch; it is kept for comparison after switching back.
            string portuguese = Language.Main_fileToolStripMenuItem;
            Assert.Equal("pt-PT", Thread.CurrentThread.CurrentUICulture.Name);
            Assert.Equal(portuguese, form.MainMenuStrip.Items[0].Text);
            Assert.Equal(Language.DumpScripting_groupBox, Ui.Find<GroupBox>(form, "gb_options").Text);
            Assert.Equal(Language.ProcessStatus_groupBox, Ui.Find<GroupBox>(form, "gb_process").Text);
            Menu(form, "englishToolStripMenuItem");
            Assert.Equal("File", form.MainMenuStrip.Items[0].Text);
            Assert.NotEqual("File", portuguese);

            Menu(form, "portuguesToolStripMenuItem");
            // Answering No to the exit question keeps the window open; Yes on Exit closes it and
            // saves the language.
            Ui.AnswerMessageBox("No", () => form.Close());
            Assert.True(form.Visible);
            Ui.AnswerMessageBox("Yes", () => Menu(form, "exitToolStripMenuItem"));
            Assert.Equal("pt-PT", Settings.Default.CurrentLanguage);

            // Invariant cultures and reloaded settings make the new form take its language from
            // the saved setting alone.
            Thread.CurrentThread.CurrentCulture = Thread.CurrentThread.CurrentUICulture = CultureInfo.InvariantCulture;
            Settings.Default.Reload();
            MainForm again = Open();
            Assert.Equal(portuguese, again.MainMenuStrip.Items[0].Text);
        }

        [Fact]
        public void PreferencesAreSavedRestoredToDefaultsAndResetCachedServers()
        {
            MainForm form = Open();
            Menu(form, "preferencesToolStripMenuItem");
            Preferences preferences = Ui.Find<Preferences>(Overlay(form), "Preferences");
            // No server cached yet: the connector's own setting is still null.
            ((System.Configuration.ApplicationSettingsBase)typeof(SqlConnector).Assembly.GetType("Bririvo.UI.Properties.Settings").GetProperty("Default").GetValue(null)).Reset();
            Ui.Click(preferences, "btnResetAutoComplete");
            DumpingScriptingOptions scripting = Ui.Find<DumpingScriptingOptions>(preferences, "dumpingScriptingOptions1");
            scripting.OneFileByTable = true;
            scripting.MaxFileSize = 5;
            // A value above Int32.MaxValue; the assertion after saving fails if it is cut down on
            // the way.
            Ui.Find<ConfigOptions>(preferences, "configOp").FlushBufferFrequency = 3000000000;
            Ui.Click(preferences, "btnSave");
            Assert.False(Overlay(form).Visible);
            Assert.Equal(3000000000, Settings.Default.FlushBufferFrequency);

            MainForm again = Open();
            DumpingScriptingOptions shown = Ui.Find<DumpingScriptingOptions>(again, "dumpingScriptingOptions1");
            Assert.True(shown.OneFileByTable);
            Assert.Equal(5, shown.MaxFileSize);

            Menu(again, "preferencesToolStripMenuItem");
            preferences = Ui.Find<Preferences>(Overlay(again), "Preferences");
            scripting = Ui.Find<DumpingScriptingOptions>(preferences, "dumpingScriptingOptions1");
            Assert.True(scripting.OneFileByTable);
            // Defaults give OneFileByTable false and MaxFileSize 50, and saving stores them.
            Ui.Click(preferences, "btnSetDefaultPrefs");
            Assert.False(scripting.OneFileByTable);
            Assert.Equal(50, scripting.MaxFileSize);
            Ui.Click(preferences, "btnSave");
            Assert.False(Settings.Default.OneFileByTable);

            // Connecting once caches the server name, so the next form's server box offers it for
            // completion until the reset clears it, whether the list becomes null or empty.
            Connected().Dispose();
            MainForm third = Open();
            Assert.Contains(server.Server, Ui.Find<TextBox>(third, "serverName").AutoCompleteCustomSource.Cast<string>());
            Menu(third, "preferencesToolStripMenuItem");
            Ui.Click(third, "btnResetAutoComplete");
            AutoCompleteStringCollection cached = Ui.Find<TextBox>(third, "serverName").AutoCompleteCustomSource;
            Assert.True(cached == null || cached.Count == 0);
        }
    }
}
