/*
 * Tests the WinForms user controls by hosting each one in a shown form and driving it the way a
 * user would. The static Ui helper finds children by name, clicks them, types into them, and
 * answers modal windows with a timer that polls on the UI thread. Each test changes a control
 * through its properties or the helpers, then checks both the control's texts and the model
 * objects it edits. The update-check test starts a separate dotnet server process on a temporary
 * folder and routes web requests to it through the default proxy. Its finally block always
 * restores the proxy, stops the process and deletes the folder.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using SQLDumper.Core;
using SQLDumper.Core.Structure;
using SQLDumper.Templates;
using SQLDumper.UI.Controls;
using SQLDumper.UI.Resources;
using Xunit;

namespace SQLDumper.Tests
{
    /// <summary>
    /// Drives window controls through their public surface: named children found with
    /// Controls.Find, clicks through PerformClick / DoDefaultAction, message boxes answered by a
    /// timer on the same thread.
    /// </summary>
    internal static class Ui
    {
        /// <summary>
        /// Gives the form a client area 20 pixels wider and taller than the control, shows it and
        /// pumps messages so handles and layout exist before a test touches children; the caller
        /// closes the form.
        /// </summary>
        public static Form Host(Control control)
        {
            Form form = new Form { ClientSize = new System.Drawing.Size(control.Width + 20, control.Height + 20) };
            form.Controls.Add(control);
            form.Show();
            Application.DoEvents();
            return form;
        }

        public static T Find<T>(Control root, string name) where T : Control
        {
            // Searches every descendant; Single throws when the name matches no control or more
            // than one, and the cast throws when the control is of another type.
            return (T)root.Controls.Find(name, true).Single();
        }

        public static void Click(Control root, string name)
        {
            Control c = Find<Control>(root, name);
            // Buttons go through PerformClick, and anything else (check boxes, list-like controls)
            // through its accessibility default action; DoEvents then runs the handlers the click
            // queued.
            if (c is Button) ((Button)c).PerformClick(); else c.AccessibilityObject.DoDefaultAction();
            Application.DoEvents();
        }

        /// <summary>Moves the focus into a box and out again, as a user leaving the box does.</summary>
        public static void Type(Control root, string name, string text)
        {
            Control box = Find<Control>(root, name);
            box.Focus();
            box.Text = text;
            // Moving the focus forward, with wrap-around, fires the box's Leave and validation
            // handlers, which is where the controls commit typed text to their model.
            box.Parent.SelectNextControl(box, true, true, true, true);
            Application.DoEvents();
        }

        /// <summary>
        /// Runs action and, once a window of the named type opens over it (MessageBoxForm, or
        /// DialogForm for a file dialog), hands that window to respond.
        /// </summary>
        public static void Answer(string windowType, Action<Form> respond, Action action)
        {
            // A Windows Forms timer ticks on the UI thread, so it can only fire while action is
            // pumping messages, for a modal window inside that window's own loop; ticks come every
            // 100 ms.
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += delegate
            {
                // Matches on the type's short name only and takes the first open form of that
                // type.
                Form window = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == windowType);
                if (window == null) return;
                // Stopped before respond so the answer is given once even if respond itself pumps
                // messages.
                timer.Stop();
                respond(window);
            };
            timer.Start();
            // Returns only after the modal window is closed by respond; if no window opened, no
            // tick ever matched and the timer is simply disposed.
            action();
            timer.Dispose();
        }

        /// <summary>
        /// Runs action, presses the named button of the message box it opens and returns the box's
        /// text (Mono's message box form keeps it in msgbox_text; there is no public reader).
        /// </summary>
        public static string AnswerMessageBox(string button, Action action)
        {
            string text = null;
            Answer("MessageBoxForm", box =>
            {
                // Reads the private field by reflection; if the field were absent GetField returns
                // null and this throws.
                text = (string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box);
                // The button text must match exactly one button, for example "OK".
                box.Controls.OfType<Button>().Single(b => b.Text == button).PerformClick();
            }, action);
            return text;
        }

        /// <summary>Runs action and answers the file dialog it opens with path.</summary>
        public static void AnswerFileDialog(string path, Action action)
        {
            Answer("DialogForm", dialog =>
            {
                // Picks the plain ComboBox (not a subclass) whose text does not hold a "(*."
                // filter pattern, which is the file-name box, and writes the path into it.
                dialog.Controls.OfType<ComboBox>().Single(c => c.GetType() == typeof(ComboBox) && !c.Text.Contains("(*.")).Text = path;
                dialog.Controls.OfType<Button>().Single(b => b.Text == "Save" || b.Text == "Open").PerformClick();
            }, action);
        }

        public static string Root
        {
            // Five levels above the test assembly folder: from
            // root/tests/SQLDumper.Tests/bin/Debug/<framework>/ the steps are framework, Debug,
            // bin, SQLDumper.Tests and tests, giving the repository root.
            get { return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../..")); }
        }

        /// <summary>Starts the update-site stand-in on a free port serving folder.</summary>
        public static Process StartUpdateServer(string folder, out int port)
        {
            // Binding to port 0 lets the operating system pick a free loopback port, which is read
            // and released for the server to take.
            System.Net.Sockets.TcpListener probe = new System.Net.Sockets.TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            string dll = Path.Combine(Root, "stubs/UpdateServer/bin/Debug/net10.0/UpdateServer.dll");
            // Builds the server project only when its output is missing, and waits for the build
            // before starting it.
            if (!File.Exists(dll))
                Process.Start("dotnet", "build \"" + Path.Combine(Root, "stubs/UpdateServer/UpdateServer.csproj") + "\"").WaitForExit();
            // The server gets the port and the folder to serve as its two arguments, both quoted
            // where paths may hold spaces.
            Process server = Process.Start(new ProcessStartInfo("dotnet", "\"" + dll + "\" " + port + " \"" + folder + "\"") { UseShellExecute = false });
            // Polls up to 100 times, 100 ms apart (about ten seconds), until a TCP connect
            // succeeds; if none does, the loop ends quietly and the process is returned anyway.
            for (int i = 0; i < 100; i++)
            {
                try { new System.Net.Sockets.TcpClient("127.0.0.1", port).Close(); break; }
                catch (System.Net.Sockets.SocketException) { Thread.Sleep(100); }
            }
            return server;
        }
    }

    [Collection("SqlServer")]
    public class ControlsTests
    {
        [Fact]
        public void CheckUpdatesReportsNewerEqualAndUnreachableSites()
        {
            // A fresh folder whose files subfolder is what the server serves, so version.txt there
            // is the version the panel reads.
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(folder, "files"));
            int port;
            Process server = Ui.StartUpdateServer(folder, out port);
            IWebProxy proxy = WebRequest.DefaultWebProxy;
            // Every WebRequest now goes through the local server as proxy, so the panel's fixed
            // update address is answered from the folder; the saved proxy is put back in finally.
            WebRequest.DefaultWebProxy = new WebProxy("127.0.0.1", port);
            try
            {
                File.WriteAllText(Path.Combine(folder, "files/version.txt"), "2.1.0.0");
                CheckUpdates panel = new CheckUpdates("SQLDumper", new System.Version(2, 0, 0, 0));
                Form form = Ui.Host(panel);
                panel.Run();
                Label result = Ui.Find<Label>(panel, "lbl_check_update");
                Assert.Equal(string.Format(Language.CheckUpdate_AvailableVersion, "2.1.0.0", "http://updates.example/"), result.Text);
                Assert.Equal(System.Drawing.Color.Green, result.ForeColor);
                StatusLabel.StatusLabel marks = Ui.Find<StatusLabel.StatusLabel>(panel, "stat1");
                Assert.All(marks.Items, i => Assert.Equal(StatusLabel.StatusItem.CurrentStatus.Success, i.Status));

                // An equal version gives the latest-version text, and the Details link stays
                // hidden.
                File.WriteAllText(Path.Combine(folder, "files/version.txt"), "2.0.0.0");
                panel.Run();
                Assert.Equal(Language.CheckUpdate_LatestVersion, result.Text);
                Assert.False(Ui.Find<LinkLabel>(panel, "Details").Visible);

                // With the server gone the download fails: red text, the first step Success, the
                // second left Performing and the last two Waiting, and the Details link shown.
                server.Kill();
                server.WaitForExit();
                panel.Run();
                Assert.Equal(string.Format(Language.CheckUpdate_FailedDownload, "http://updates.example/"), result.Text);
                Assert.Equal(System.Drawing.Color.Red, result.ForeColor);
                Assert.Equal(new[] { StatusLabel.StatusItem.CurrentStatus.Success, StatusLabel.StatusItem.CurrentStatus.Performing, StatusLabel.StatusItem.CurrentStatus.Waiting, StatusLabel.StatusItem.CurrentStatus.Waiting },
                    marks.Items.Select(i => i.Status).ToArray());
                Assert.True(Ui.Find<LinkLabel>(panel, "Details").Visible);
                // Repeats the same request to capture the exception message that the Details box
                // is expected to show.
                WebException expected = Assert.Throws<WebException>(() => WebRequest.Create("http://updates.example/files/version.txt").GetResponse());
                // Mono's LinkLabel takes a click from the mouse only; its protected raiser stands in.
                LinkLabel link = Ui.Find<LinkLabel>(panel, "Details");
                // Calls the protected OnLinkClicked with the first link, which is what a mouse
                // click raises.
                MethodInfo raise = typeof(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic | BindingFlags.Instance);
                string details = Ui.AnswerMessageBox("OK", () => raise.Invoke(link, new object[] { new LinkLabelLinkClickedEventArgs(link.Links[0]) }));
                Assert.Equal(expected.Message, details);
                form.Close();
            }
            finally
            {
                // Runs even after a failed assertion, so later tests keep the normal proxy and no
                // server process is left running.
                WebRequest.DefaultWebProxy = proxy;
                if (!server.HasExited) server.Kill();
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void DumpingScriptingOptionsKeepsOneBehaviourAndRoundTripsEveryValue()
        {
            DumpingScriptingOptions options = new DumpingScriptingOptions();
            Form form = Ui.Host(options);
            string[] boxes = { "chkAddAllRecords", "chkAddOnlyNewRecords", "chkAddNewUpdateExistingRecords", "chkOnlyUpdateRecords" };
            Func<string[]> checkedBoxes = () => boxes.Where(b => Ui.Find<CheckBox>(options, b).Checked).ToArray();

            // For each behaviour the property round-trips and exactly one box, the one at that
            // behaviour's index, is checked.
            foreach (ScriptingOptionsDef.ScriptingBehaviour behaviour in Enum.GetValues(typeof(ScriptingOptionsDef.ScriptingBehaviour)))
            {
                options.ExecutingBehaviour = behaviour;
                Assert.Equal(behaviour, options.ExecutingBehaviour);
                Assert.Equal(boxes[(int)behaviour], checkedBoxes().Single());
            }
            // The boxes act like radio buttons: the first click checks this box and clears the
            // others, and a second click on the checked box leaves it checked instead of clearing
            // every box.
            Ui.Click(options, "chkAddOnlyNewRecords");
            Assert.Equal(new[] { "chkAddOnlyNewRecords" }, checkedBoxes());
            Ui.Click(options, "chkAddOnlyNewRecords");
            Assert.Equal(new[] { "chkAddOnlyNewRecords" }, checkedBoxes());
            Assert.Equal(ScriptingOptionsDef.ScriptingBehaviour.AddOnlyNewRecords, options.ExecutingBehaviour);

            ComboBox units = Ui.Find<ComboBox>(options, "cmbFileSizeType");
            // Every SizeType value must survive a set followed by a get.
            foreach (Types.SizeType size in Enum.GetValues(typeof(Types.SizeType)))
            {
                options.FileSizeType = size;
                Assert.Equal(size, options.FileSizeType);
            }
            // Choosing the "GB" text in the combo box maps back to GigaBytes.
            units.SelectedItem = "GB";
            Assert.Equal(Types.SizeType.GigaBytes, options.FileSizeType);

            options.MaxFileSize = 7;
            options.SetGOEachNStatements = 250;
            foreach (bool value in new[] { true, false })
            {
                // Chained assignments set all eight flags at once, first to true and then to
                // false, so each property is checked both setting and clearing.
                options.OneFileByTable = options.AlwaysInsertColumnName = options.SortTable = options.HeaderIncludesExecutionDate = value;
                options.SetIdentityOnOff = options.SetNoCountOnOption = options.IgnoreTimeInDateTime = options.AlwaysInsertBrackets = value;
                Assert.Equal(Enumerable.Repeat(value, 8), new[] { options.OneFileByTable, options.AlwaysInsertColumnName, options.SortTable,
                    options.HeaderIncludesExecutionDate, options.SetIdentityOnOff, options.SetNoCountOnOption, options.IgnoreTimeInDateTime, options.AlwaysInsertBrackets });
            }
            // The numbers set before the loop are untouched by toggling the flags.
            Assert.Equal(7, options.MaxFileSize);
            Assert.Equal(250, options.SetGOEachNStatements);
            form.Close();
        }

        [Fact]
        public void DumpingOptionsShowsTheCustomEncodingOnlyForOther()
        {
            DumpingOptions options = new DumpingOptions();
            Form form = Ui.Host(options);
            ComboBox encodings = Ui.Find<ComboBox>(options, "cmbEncoding");
            TextBox custom = Ui.Find<TextBox>(options, "txtCustomEncoding");
            Assert.False(custom.Visible);

            encodings.SelectedIndex = 4;
            Assert.True(custom.Visible);
            Assert.Equal(Bririvo.Core.Types.EncodingTypes.Other, options.PredefinedEncoding);
            custom.Text = "iso-8859-15";
            Assert.Equal("iso-8859-15", options.Encoding);

            // Index 2 is UTF8; leaving "other" hides the box and Encoding becomes empty.
            encodings.SelectedIndex = 2;
            Assert.False(custom.Visible);
            Assert.Equal(string.Empty, options.Encoding);
            Assert.Equal(Bririvo.Core.Types.EncodingTypes.UTF8, options.PredefinedEncoding);
            // Setting the property selects the matching combo item, so the combo shows "ASCII".
            options.PredefinedEncoding = Bririvo.Core.Types.EncodingTypes.ASCII;
            Assert.Equal("ASCII", encodings.Text);
            form.Close();
        }

        private static List<Table> SampleTables(string owner, params string[] names)
        {
            List<Table> tables = new List<Table>();
            foreach (string name in names)
            {
                // Ids run from 1 in list order; every table gets the same two columns, Id and
                // Name.
                Table table = new Table(tables.Count + 1, owner, name, false);
                table.AddColumn("Id", 1, "int", "PRIMARY KEY", true, null);
                table.AddColumn("Name", 2, "nvarchar", "", false, "Latin1_General_CI_AS");
                tables.Add(table);
            }
            return tables;
        }

        [Fact]
        public void DumpingSelectorMovesTablesAndSetsColumnOptions()
        {
            DumpingSelector selector = new DumpingSelector();
            selector.Tables = SampleTables("dbo", "Customers", "Orders", "Products");
            selector.Views = SampleTables("dbo", "ActiveCustomers");
            selector.SqlQueries = new List<TSqlQuery>();
            Form form = Ui.Host(selector);
            selector.FillInfo();
            ListBox all = Ui.Find<ListBox>(selector, "lstAllTables");
            ListBox chosen = Ui.Find<ListBox>(selector, "lstTablesSelection");
            // Only the three tables are listed here; views have their own list on another tab.
            Assert.Equal(3, all.Items.Count);

            // Items are "owner.name" strings.
            all.SelectedItem = "dbo.Orders";
            Ui.Click(selector, "ChooseOneTable");
            Assert.Equal(new object[] { "dbo.Orders" }, chosen.Items.Cast<object>());
            // Choosing a table sets Checked on its model object, shown here in Tables order: only
            // Orders, the second table.
            Assert.Equal(new[] { false, true, false }, selector.Tables.Select(t => t.Checked));

            CheckedListBox columns = Ui.Find<CheckedListBox>(selector, "chkColumnTableSelection");
            // The column list shows the columns of the chosen table.
            Assert.Equal(new object[] { "Id", "Name" }, columns.Items.Cast<object>());
            columns.SelectedIndex = 1;
            // Unchecking an item clears Checked on the model column at the same index.
            columns.SetItemChecked(1, false);
            Table orders = selector.Tables[1];
            Assert.False(orders.Columns[1].Checked);
            // The where clause, order index and direction apply to the selected column (index 1,
            // Name), while Top applies to the whole table; Type leaves each box so its value is
            // committed.
            Ui.Type(selector, "txtTableWhereClause", "Name like 'A%'");
            Ui.Find<NumericUpDown>(selector, "nudTableOrderId").Value = 2;
            Ui.Find<ComboBox>(selector, "cmbTableOrderDirection").SelectedItem = "DESC";
            Ui.Type(selector, "txtTop", "10");
            Assert.Equal("Name like 'A%'", orders.Columns[1].WhereClause);
            Assert.Equal(2, orders.Columns[1].OrderByIndex);
            Assert.Equal(Types.OrderByDirection.Descending, orders.Columns[1].OrderByDirection);
            Assert.Equal(10, orders.Top);
            columns.SelectedIndex = 0;
            // Selecting another column reloads the boxes from that column, whose where clause is
            // empty.
            Assert.Equal(string.Empty, Ui.Find<TextBox>(selector, "txtTableWhereClause").Text);
            // Leaves Id unchecked and Name checked so that a later re-choose can show which column
            // states survive a drop.
            columns.SetItemChecked(0, false);
            columns.SelectedIndex = 1;
            columns.SetItemChecked(1, true);

            chosen.SelectedItem = "dbo.Orders";
            // Dropping the table unchecks it and resets the column's where clause to empty and its
            // order index to 0.
            Ui.Click(selector, "dropOneTable");
            Assert.Empty(chosen.Items);
            Assert.False(orders.Checked);
            Assert.Equal(string.Empty, orders.Columns[1].WhereClause);
            Assert.Equal(0, orders.Columns[1].OrderByIndex);
            all.SelectedItem = "dbo.Orders";
            Ui.Click(selector, "ChooseOneTable");
            // After the drop and a re-choose, the column check marks are kept both in the model
            // and in the list; only the filters were reset.
            Assert.Equal(new[] { false, true }, orders.Columns.Select(c => c.Checked));
            Assert.Equal(new[] { false, true }, new[] { columns.GetItemChecked(0), columns.GetItemChecked(1) });
            Ui.Click(selector, "dropOneTable");

            // Choosing all and dropping all each open a message box, which is answered with OK.
            Ui.AnswerMessageBox("OK", () => Ui.Click(selector, "chooseAllTables"));
            Assert.Equal(3, chosen.Items.Count);
            Assert.All(selector.Tables, t => Assert.True(t.Checked));
            Ui.AnswerMessageBox("OK", () => Ui.Click(selector, "dropAllTables"));
            Assert.Equal(3, all.Items.Count);
            Assert.All(selector.Tables, t => Assert.False(t.Checked));

            // Tab index 1 holds the views.
            Ui.Find<TabControl>(selector, "tabSelector").SelectedIndex = 1;
            Ui.Find<ListBox>(selector, "lstAllViews").SelectedIndex = 0;
            Ui.Click(selector, "chooseOneView");
            Assert.True(selector.Views[0].Checked);
            CheckedListBox viewColumns = Ui.Find<CheckedListBox>(selector, "chkColumnViewSelection");
            viewColumns.SelectedIndex = 1;
            Ui.Type(selector, "txtViewWhereClause", "Id > 5");
            Assert.Equal("Id > 5", selector.Views[0].Columns[1].WhereClause);
            // Where clauses are kept per view column: index 0 shows an empty box, and returning to
            // index 1 brings back "Id > 5".
            viewColumns.SelectedIndex = 0;
            Assert.Equal(string.Empty, Ui.Find<TextBox>(selector, "txtViewWhereClause").Text);
            viewColumns.SelectedIndex = 1;
            Assert.Equal("Id > 5", Ui.Find<TextBox>(selector, "txtViewWhereClause").Text);
            form.Close();
        }

        [Fact]
        public void DumpingSelectorAddsEditsDeletesAndChecksCustomQueries()
        {
            DumpingSelector selector = new DumpingSelector();
            selector.Tables = SampleTables("dbo", "Customers");
            selector.Views = new List<Table>();
            Form form = Ui.Host(selector);
            selector.FillInfo();
            // Tab index 2 holds the custom queries.
            Ui.Find<TabControl>(selector, "tabSelector").SelectedIndex = 2;
            DataGridView grid = Ui.Find<DataGridView>(selector, "gridViewCustomQueries");

            // Each add opens the query panel; OK stores a TSqlQuery with the typed table and
            // statement, adds a grid row and hides the panel again.
            foreach (string table in new[] { "dbo.Customers", "dbo.Orders" })
            {
                Ui.Click(selector, "btnAddRow");
                Ui.Find<TextBox>(selector, "txtTableName").Text = table;
                Ui.Find<TextBox>(selector, "txtSQLQuery").Text = "SELECT * FROM " + table;
                Ui.Click(selector, "btnNewQueryOk");
            }
            Assert.Equal(new[] { "dbo.Customers", "dbo.Orders" }, selector.SqlQueries.Select(q => q.TableName));
            Assert.Equal(2, grid.Rows.Count);
            Assert.False(Ui.Find<Panel>(selector, "pnlSQLQuery").Visible);

            // Column 1 holds the statement; ending the edit writes the new text back to the second
            // query.
            grid.CurrentCell = grid.Rows[1].Cells[1];
            grid.BeginEdit(true);
            grid.EditingControl.Text = "SELECT Id FROM dbo.Orders";
            grid.EndEdit();
            Assert.Equal("SELECT Id FROM dbo.Orders", selector.SqlQueries[1].TSqlStatement);

            // Deletes the current row, the one edited above, leaving only the Customers query.
            Ui.Click(selector, "btnDelRow");
            Assert.Equal(new[] { "dbo.Customers" }, selector.SqlQueries.Select(q => q.TableName));
            Assert.Equal(1, grid.Rows.Count);

            Ui.Click(selector, "btnAddRow");
            TextBox query = Ui.Find<TextBox>(selector, "txtSQLQuery");
            query.Text = "SELECT Id, Name FROM dbo.Customers WHERE Id > 1";
            // A read-only SELECT gets the valid-syntax message, while a DELETE gets a message
            // naming DELETE.
            Assert.Equal(Language.DumpSelector_ValidCustomQuerySyntax, Ui.AnswerMessageBox("OK", () => Ui.Click(selector, "btnTestSqlQuery")));
            query.Text = "DELETE FROM dbo.Customers";
            Assert.Contains("DELETE", Ui.AnswerMessageBox("OK", () => Ui.Click(selector, "btnTestSqlQuery")));
            // Cancelling adds nothing, so one row is left; the first delete removes it and the
            // second finds an empty grid and leaves it empty.
            Ui.Click(selector, "btnSQLQueryCancel");
            Ui.Click(selector, "btnDelRow");
            Ui.Click(selector, "btnDelRow");
            Assert.Empty(selector.SqlQueries);
            Assert.Equal(0, grid.Rows.Count);
            form.Close();
        }

        [Fact]
        public void ProcessStatusShowsTimesAndPercentagesBetweenStartAndStop()
        {
            ProcessStatus status = new ProcessStatus();
            Form form = Ui.Host(status);
            // Start shows the start time as hh:mm:ss and makes the total progress bar visible.
            status.Start();
            Assert.Matches(@"^\d\d:\d\d:\d\d$", Ui.Find<Label>(status, "lbl_start_time").Text);
            Assert.True(Ui.Find<ProgressBar>(status, "prgBarTotal").Visible);
            // The setters format their labels directly: a one-hour, two-minute, three-second span
            // becomes "01:02:03", and percentages get a " %" suffix.
            status.ElapsedTime = new TimeSpan(1, 2, 3);
            status.ItemName = "dbo.Orders";
            status.ItemPercentage = 70;
            status.TotalPercentage = 40;
            Assert.Equal("01:02:03", Ui.Find<Label>(status, "lbl_elapsed_time").Text);
            Assert.Equal("70 %", Ui.Find<Label>(status, "lbItemPercent").Text);
            Assert.Equal("40 %", Ui.Find<Label>(status, "lbl_percent").Text);
            Assert.Equal(40, Ui.Find<ProgressBar>(status, "prgBarTotal").Value);
            Assert.Equal("dbo.Orders", Ui.Find<Label>(status, "lbItemName").Text);

            // Stop hides the time and progress controls and clears the total percentage text.
            status.Stop();
            Assert.False(Ui.Find<ProgressBar>(status, "prgBarTotal").Visible);
            Assert.False(Ui.Find<Label>(status, "lbl_start_time").Visible);
            Assert.Equal(string.Empty, Ui.Find<Label>(status, "lbl_percent").Text);
            form.Close();
        }

        [Fact]
        public void InitializeLabelsShowsPortugueseTexts()
        {
            // The controls are built under the current UI culture; the culture is saved here and
            // restored in finally.
            CultureInfo culture = Thread.CurrentThread.CurrentUICulture;
            ConfigOptions config = new ConfigOptions();
            DumpingOptions output = new DumpingOptions();
            DumpingScriptingOptions scripting = new DumpingScriptingOptions();
            DumpingSelector selector = new DumpingSelector();
            ProcessStatus status = new ProcessStatus();
            CheckUpdates updates = new CheckUpdates("SQLDumper", new System.Version(1, 0));
            string english = Ui.Find<GroupBox>(config, "gbConfig").Text;
            try
            {
                // Under pt-PT, each InitializeLabels call reloads its texts from the Language
                // resources, whose properties now also resolve to Portuguese, so the asserts
                // compare against the same lookups.
                Thread.CurrentThread.CurrentUICulture = new CultureInfo("pt-PT");
                config.InitializeLabels();
                output.InitializeLabels();
                scripting.InitializeLabels();
                selector.InitializeLabels();
                status.InitializeLabels();
                updates.InitializeLabels();
                // Checks that the group box text changed from what it had when the control was
                // built.
                Assert.NotEqual(english, Ui.Find<GroupBox>(config, "gbConfig").Text);
                Assert.Equal(Language.ConfigOptions_groupBox, Ui.Find<GroupBox>(config, "gbConfig").Text);
                Assert.Equal(Language.DumpOptions_OtherEncoding, Ui.Find<ComboBox>(output, "cmbEncoding").Items[4]);
                Assert.Equal(Language.DumpScripting_chkAddAllRecords, Ui.Find<CheckBox>(scripting, "chkAddAllRecords").Text);
                Assert.Equal(Language.DumpSelector_tabTables, Ui.Find<TabPage>(selector, "tabTables").Text);
                Assert.Equal(Language.ProcessStatus_groupBox, Ui.Find<GroupBox>(status, "gb_process").Text);
                Assert.Equal(Language.CheckUpdate_Title, Ui.Find<Label>(updates, "lbl_title_check").Text);
            }
            finally
            {
                Thread.CurrentThread.CurrentUICulture = culture;
            }
        }
    }
}
