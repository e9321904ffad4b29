/*
 * Integration tests that dump the Sample database, on the server from the shared SqlServerFixture,
 * through Generator into a temporary folder. Each test builds a Template with NewTemplate, which
 * applies the defaults, the test's options, the connection, the catalog load and the chosen
 * objects in that order. Dump then runs the generator with its events captured into the errors and
 * warnings lists, and returns the text of the single output file. xUnit makes a new instance per
 * test, so every test gets its own folder and empty lists, and Dispose deletes the folder. Tests
 * that dump twice into the same folder delete Sample.sql in between.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Bririvo.Core.Sql;
using SQLDumper.Core;
using SQLDumper.Core.Commons;
using SQLDumper.Core.Dynamic;
using SQLDumper.Core.Structure;
using SQLDumper.Engine;
using SQLDumper.Resources;
using SQLDumper.Templates;
using Xunit;
using Behaviour = SQLDumper.Templates.ScriptingOptionsDef.ScriptingBehaviour;
using EncodingTypes = Bririvo.Core.Types.EncodingTypes;

namespace SQLDumper.Tests
{
    /// <summary>
    /// Dumps of the stand-in's Sample database through Generator, with templates filled as
    /// MainForm fills them; the scripts are read back from a temporary folder.
    /// </summary>
    [Collection("SqlServer")]
    public class EngineTests : IDisposable
    {
        /// <summary>
        /// Scripts are split and compared on the platform newline, so expected texts are built with
        /// NL or allow either line ending.
        /// </summary>
        private static readonly string NL = Environment.NewLine;
        private readonly SqlServerFixture server;
        /// <summary>
        /// A unique name per test instance keeps parallel or repeated runs from sharing files.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "dump" + Guid.NewGuid().ToString("N"));
        private readonly List<string> errors = new List<string>();
        private readonly List<string> warnings = new List<string>();

        public EngineTests(SqlServerFixture server)
        {
            this.server = server;
            Directory.CreateDirectory(dir);
        }

        public void Dispose()
        {
            Directory.Delete(dir, true);
        }

        /// <summary>
        /// Preferences' defaults (header date off, to compare whole files), then the options, the
        /// connection, the catalog read by Loading, the chosen tables and views and the folder.
        /// </summary>
        private Template NewTemplate(Action<Template> options, params string[] objects)
        {
            var t = new Template();
            t.ScriptOptDef.FileSizeType = Types.SizeType.KiloBytes;
            t.ScriptOptDef.MaxFileSize = 50;
            t.ScriptOptDef.SortTable = true;
            t.ScriptOptDef.HeaderIncludesExecutionDate = false;
            t.ScriptOptDef.SetGOEachNStatements = 1000;
            // Options run before the catalog is loaded, so per-table or per-column settings must
            // be made on the returned template (as the Top/Where test does).
            options?.Invoke(t);
            t.ConnDef.AuthMethodDescription = "SQL Server Authentication";
            t.ConnDef.Server = server.Server;
            t.ConnDef.Username = server.Login;
            t.ConnDef.Password = server.Password;
            t.ConnDef.Database = "Sample";
            t.ConnDef.SqlInfo = new SqlServerInfo(Connect.ToDatabase(t.ConnDef.AuthMethod, server.Server, server.Login, server.Password, "Sample"), "Sample");
            Loading.FillTablesViewsTab(t);
            foreach (Table item in t.DataDef.Tables.Concat(t.DataDef.Views))
            {
                // Names are compared without brackets, so "dbo.Order Lines" matches; every object
                // not listed is unchecked.
                item.Checked = objects.Contains(Filter.UnsetBrackets(item.BigName));
            }

            t.OutputDef.OutputDirPath = dir;
            return t;
        }

        private static Table Find(List<Table> items, string name)
        {
            // First throws when no object has that name.
            return items.First(i => Filter.UnsetBrackets(i.BigName) == name);
        }

        /// <summary>Runs the dump as MainForm does and gives the single file's text, if any.</summary>
        private string Dump(Template t, Action<Generator> subscribe = null)
        {
            // The two strings appear in the script header as "Tests  1.2.3".
            var gen = new Generator(t, "1.2.3", "Tests");
            gen.OnDumpError += (s, e) => errors.Add(e.Message);
            gen.OnDumpWarning += (s, e) => warnings.Add(e.Message);
            subscribe?.Invoke(gen);
            gen.Dump();
            gen.Dispose();
            string file = Path.Combine(dir, "Sample.sql");
            // Null when no single file was written, for example when nothing was selected or one
            // file per table is on.
            return File.Exists(file) ? File.ReadAllText(file) : null;
        }

        private static string[] Inserts(string script)
        {
            // Keeps only lines that start with INSERT, so inserts indented by a tab inside IF
            // blocks are skipped unless tabs are removed first.
            return script.Split(new[] { NL }, StringSplitOptions.None).Where(l => l.StartsWith("INSERT")).ToArray();
        }

        [Fact]
        public void SingleFileHasTheHeaderEveryValueTypeAndReferencedTablesFirst()
        {
            // Expected literals show the rules: char values keep padding, nvarchar gets N, quotes
            // are doubled, money has two decimals, bits are 1/0, binary is 0x..., times start with
            // a space, and missing values are NULL.
            string script = Dump(NewTemplate(null, "dbo.Customers", "dbo.Employees", "dbo.Orders", "dbo.Order Lines"));
            Assert.Empty(errors);

            Assert.StartsWith("/*" + NL + "\tSQL Server Dumper" + NL, script);
            Assert.Contains("Tests  1.2.3" + NL, script);
            Assert.Contains("SQLDumper Engine  1.0.0" + NL + NL + "\tCopyright © Bririvo", script);
            Assert.Contains(Language.Message_Database + "`Sample`", script);
            Assert.DoesNotContain(Language.Message_CreationDate, script);

            // Rows come table by table, Customers, Employees, Orders and then Order Lines, with
            // referenced tables first; only the identity table's inserts carry a column list.
            Assert.Equal(new[]
            {
                "INSERT INTO dbo.Customers (CustomerId, Code, Name, Email, Balance, Active, Created) VALUES (1, 'ALF  ', N'Alfreds Futterkiste', 'alfreds@example.com', 1250.50, 1, '20200115 09:30:00')",
                "INSERT INTO dbo.Customers (CustomerId, Code, Name, Email, Balance, Active, Created) VALUES (2, 'OBR  ', N'O''Brien & Sons', NULL, -20.00, 0, '20210601 14:05:30.25')",
                "INSERT INTO dbo.Customers (CustomerId, Code, Name, Email, Balance, Active, Created) VALUES (3, 'ZOE  ', N'Zoë Café', 'zoe@example.com', NULL, 1, '20221231 23:59:59')",
                "INSERT INTO dbo.Employees VALUES (1, N'Ana Silva', NULL, '6f9619ff-8b86-d011-b42d-00c04fc964ff', 0x89504E47)",
                "INSERT INTO dbo.Employees VALUES (2, N'Bruno Costa', 1, NULL, NULL)",
                "INSERT INTO dbo.Employees VALUES (3, N'Carla Dias', 1, '0e984725-c51c-4bf4-9960-e1c80e27aba0', 0x)",
                "INSERT INTO dbo.Orders VALUES (10248, 1, 2, '20230301', ' 14:30:00', '20230301 14:30:00 +01:00', N'EU')",
                "INSERT INTO dbo.Orders VALUES (10249, 2, NULL, '20230302', NULL, NULL, NULL)",
                "INSERT INTO dbo.Orders VALUES (5000000000, 1, 3, '20230410', ' 08:15:30.1234567', '20230410 08:15:30.1234567 -05:00', N'US')",
                "INSERT INTO dbo.[Order Lines] VALUES (10248, 1, 'Chai', 10, 18.00, 0.5)",
                "INSERT INTO dbo.[Order Lines] VALUES (10248, 2, 'Chef Anton''s Gumbo', 2, 21.35, NULL)",
                "INSERT INTO dbo.[Order Lines] VALUES (10249, 1, 'Tofu', 5, 23.25, 1.25)",
                "INSERT INTO dbo.[Order Lines] VALUES (5000000000, 1, 'Chai', 1, 18.00, 0.5)",
            }, Inserts(script));

            // The identity table and the table that references itself.
            Assert.Contains(NL + "-- `dbo.Customers`" + NL + "SET IDENTITY_INSERT dbo.Customers ON" + NL + "GO" + NL + "INSERT", script);
            Assert.Contains("'20221231 23:59:59')" + NL + "SET IDENTITY_INSERT dbo.Customers OFF" + NL + "GO" + NL, script);
            // Employees references itself, so its constraint is turned off around its three
            // inserts; Orders gets no ALTER at all.
            Assert.Matches(@"-- `dbo.Employees`\r?\nALTER TABLE dbo.Employees NOCHECK CONSTRAINT \w+\r?\nGO\r?\nINSERT(.*\n){3}ALTER TABLE dbo.Employees CHECK CONSTRAINT \w+\r?\nGO", script);
            Assert.DoesNotContain("ALTER TABLE dbo.Orders", script);
        }

        [Fact]
        public void OptionsDateGoNoCountBracketsColumnNamesAndTimeDropped()
        {
            string script = Dump(NewTemplate(t =>
            {
                t.ScriptOptDef.HeaderIncludesExecutionDate = true;
                t.ScriptOptDef.SetGOEachNStatements = 2;
                t.ScriptOptDef.SetNoCountOnOption = true;
                t.ScriptOptDef.IgnoreTimeInDateTime = true;
                t.ScriptOptDef.AlwaysInsertBrackets = true;
                t.ScriptOptDef.AlwaysInsertColumnName = true;
            }, "dbo.Customers", "dbo.Order Lines"));

            // The date option adds the creation date, today in yyyy-MM-dd form.
            Assert.Contains(Language.Message_CreationDate + DateTime.Now.ToString("yyyy-MM-dd"), script);
            // NOCOUNT comes right after the table heading, before IDENTITY_INSERT.
            Assert.Contains("-- `[dbo].[Customers]`" + NL + "SET NOCOUNT ON" + NL + "GO" + NL + "SET IDENTITY_INSERT [dbo].[Customers] ON", script);
            // With time ignored the datetime keeps only its date, and brackets and column names go
            // everywhere.
            Assert.Contains("INSERT INTO [dbo].[Customers] ([CustomerId], [Code], [Name], [Email], [Balance], [Active], [Created]) VALUES (1, 'ALF  ', N'Alfreds Futterkiste', 'alfreds@example.com', 1250.50, 1, '20200115')", script);
            Assert.Contains("INSERT INTO [dbo].[Order Lines] ([OrderId], [Line], [Product], [Quantity], [Price], [Weight]) VALUES (10248, 1, 'Chai', 10, 18.00, 0.5)", script);

            // GO after every second row of a table: 1 of 3 customers, 2 of 4 order lines.
            string lines = script.Substring(script.IndexOf("[Order Lines]`"));
            // Order Lines has four rows, so a GO every two rows gives exactly two.
            Assert.Equal(2, Regex.Matches(lines, @"\)\r?\nGO\r?\n").Count);
            Assert.Matches(@"VALUES \(2, 'OBR.*\r?\nGO\r?\n", script);
        }

        [Fact]
        public void OneFilePerTableAndSplittingIntoParts()
        {
            string[] all = { "dbo.Customers", "dbo.Employees", "dbo.Orders", "dbo.Order Lines" };
            // Per-table files are named Sample.owner.name.sql, with brackets kept where the name
            // needs them; the ordinal sort fixes the expected order.
            Dump(NewTemplate(t => t.ScriptOptDef.OneFileByTable = true, all));
            Assert.Equal(new[] { "Sample.dbo.Customers.sql", "Sample.dbo.Employees.sql", "Sample.dbo.Orders.sql", "Sample.dbo.[Order Lines].sql" },
                Directory.GetFiles(dir).Select(Path.GetFileName).OrderBy(n => n, StringComparer.Ordinal).ToArray());
            string orders = File.ReadAllText(Path.Combine(dir, "Sample.dbo.Orders.sql"));
            Assert.Contains("Table:     'dbo.Orders'", orders);
            Assert.Equal(3, Inserts(orders).Length);

            // The unsplit file is kept as the reference, and then deleted so the split run starts
            // clean.
            string whole = Dump(NewTemplate(null, all));
            File.Delete(Path.Combine(dir, "Sample.sql"));
            Dump(NewTemplate(t => t.ScriptOptDef.MaxFileSize = 1, all));
            // Per-table files from the first run are filtered out; sorting by path length first
            // puts Sample.sql before Sample.01.sql, Sample.02.sql and so on.
            string[] parts = Directory.GetFiles(dir, "Sample.*sql").Where(f => !f.Contains(".dbo.")).OrderBy(f => f.Length).ThenBy(f => f).ToArray();
            Assert.Equal(new[] { "Sample.sql", "Sample.01.sql" }, parts.Take(2).Select(Path.GetFileName));
            Assert.All(parts, p => Assert.True(File.ReadAllText(p).Length <= 1024));
            // Splitting only divides the text: the parts joined in order equal the unsplit file,
            // and each part stays within 1024 characters.
            Assert.Equal(whole, string.Concat(parts.Select(File.ReadAllText)));
        }

        /// <summary>
        /// ASCII turns each non-ASCII letter into '?'; ANSIDefault is compared against
        /// Encoding.Default, and Other uses the custom name.
        /// </summary>
        [Theory]
        [InlineData(EncodingTypes.UTF8, "", "utf-8", "N'Zoë Café'")]
        [InlineData(EncodingTypes.Unicode, "", "utf-16", "N'Zoë Café'")]
        [InlineData(EncodingTypes.ASCII, "", "us-ascii", "N'Zo? Caf?'")]
        [InlineData(EncodingTypes.Other, "iso-8859-1", "iso-8859-1", "N'Zoë Café'")]
        [InlineData(EncodingTypes.ANSIDefault, "", null, "N'Zoë Café'")]
        public void EachEncodingChoice(EncodingTypes predefined, string custom, string expected, string text)
        {
            Dump(NewTemplate(t => { t.OutputDef.PredefinedEncoding = predefined; t.OutputDef.Encoding = custom; }, "dbo.Customers"));
            Encoding encoding = expected == null ? Encoding.Default : Encoding.GetEncoding(expected);
            byte[] bytes = File.ReadAllBytes(Path.Combine(dir, "Sample.sql"));
            byte[] preamble = encoding.GetPreamble();
            // The file must begin with the encoding's preamble (byte order mark), or with nothing
            // when the encoding has none.
            Assert.Equal(preamble, bytes.Take(preamble.Length));
            Assert.Contains(text, encoding.GetString(bytes, preamble.Length, bytes.Length - preamble.Length));
        }

        [Theory]
        [InlineData(Behaviour.AddOnlyNewRecords, "IF NOT EXISTS (SELECT 1 FROM dbo.[Order Lines] WHERE OrderId = 10248 AND Line = 2)\r\n\tINSERT INTO dbo.[Order Lines] VALUES (10248, 2, 'Chef Anton''s Gumbo', 2, 21.35, NULL)\r\n")]
        [InlineData(Behaviour.AddNewAndUpdateExistingRecords, "IF EXISTS (SELECT 1 FROM dbo.[Order Lines] WHERE OrderId = 10248 AND Line = 2)\r\n\tUPDATE dbo.[Order Lines] SET Product = 'Chef Anton''s Gumbo', Quantity = 2, Price = 21.35, Weight = NULL WHERE OrderId = 10248 AND Line = 2\r\nELSE\r\n\tINSERT INTO dbo.[Order Lines] VALUES (10248, 2, 'Chef Anton''s Gumbo', 2, 21.35, NULL)\r\n")]
        [InlineData(Behaviour.OnlyUpdateRecords, "\r\nUPDATE dbo.[Order Lines] SET Product = 'Chef Anton''s Gumbo', Quantity = 2, Price = 21.35, Weight = NULL WHERE OrderId = 10248 AND Line = 2\r\n")]
        public void RecordBehavioursMatchRowsByPrimaryKeyAndNeedOne(Behaviour behaviour, string statement)
        {
            // The view has no primary key, so its rows fail with one error, while the four Order
            // Lines rows are written in the chosen form.
            string script = Dump(NewTemplate(t => t.ScriptOptDef.ExecutingBehaviour = behaviour, "dbo.Order Lines", "dbo.CustomerOrders"));
            Assert.Contains(statement.Replace("\r\n", NL), script);
            // Tabs are removed so inserts nested in IF blocks are counted; only-update writes no
            // INSERT at all.
            Assert.Equal(behaviour == Behaviour.OnlyUpdateRecords ? 0 : 4, Inserts(script.Replace("\t", "")).Length);
            Assert.Equal(new[] { "dbo.CustomerOrders: " + Language.Errors_DumpTable + NL + "[Table dbo.CustomerOrders must have a primary key]" }, errors);
        }

        [Fact]
        public void TopWhereAndOrderByPerTableAndAView()
        {
            Template t = NewTemplate(null, "dbo.Order Lines", "dbo.CustomerOrders");
            Table lines = Find(t.DataDef.Tables, "dbo.Order Lines");
            // Quantity > 1 leaves the rows at 18.00, 21.35 and 23.25; price descending with Top 2
            // keeps Tofu (23.25) and Gumbo (21.35).
            lines.Top = 2;
            lines.FindColumn("Quantity").WhereClause = "> 1";
            lines.FindColumn("Price").OrderByIndex = 1;
            lines.FindColumn("Price").OrderByDirection = Types.OrderByDirection.Descending;
            // Leaving Weight out makes the inserts list their columns.
            lines.FindColumn("Weight").Checked = false;
            // The view's rows come out ordered by OrderId.
            Find(t.DataDef.Views, "dbo.CustomerOrders").FindColumn("OrderId").OrderByIndex = 1;

            Assert.Equal(new[]
            {
                "INSERT INTO dbo.[Order Lines] (OrderId, Line, Product, Quantity, Price) VALUES (10249, 1, 'Tofu', 5, 23.25)",
                "INSERT INTO dbo.[Order Lines] (OrderId, Line, Product, Quantity, Price) VALUES (10248, 2, 'Chef Anton''s Gumbo', 2, 21.35)",
                "INSERT INTO dbo.CustomerOrders VALUES (N'Alfreds Futterkiste', 10248, '20230301')",
                "INSERT INTO dbo.CustomerOrders VALUES (N'O''Brien & Sons', 10249, '20230302')",
                "INSERT INTO dbo.CustomerOrders VALUES (N'Alfreds Futterkiste', 5000000000, '20230410')",
            }, Inserts(Dump(t)));
            Assert.Empty(errors);
        }

        [Fact]
        public void AViewGetsIdentityInsertOnlyWithTheSetIdentityOption()
        {
            // With the option on, even a view is wrapped in IDENTITY_INSERT ON and OFF; without it
            // there is none.
            string script = Dump(NewTemplate(t => t.ScriptOptDef.SetIdentityOnOff = true, "dbo.CustomerOrders"));
            Assert.Contains(NL + "-- `dbo.CustomerOrders`" + NL + "SET IDENTITY_INSERT dbo.CustomerOrders ON" + NL + "GO" + NL + "INSERT", script);
            Assert.EndsWith("SET IDENTITY_INSERT dbo.CustomerOrders OFF" + NL + "GO" + NL, script);
            File.Delete(Path.Combine(dir, "Sample.sql"));
            Assert.DoesNotContain("SET IDENTITY_INSERT", Dump(NewTemplate(null, "dbo.CustomerOrders")));
        }

        [Fact]
        public void CustomQueriesAreDumpedAndOnesThatChangeDataRefused()
        {
            // No tables or views are chosen, so only the custom queries produce rows.
            Template t = NewTemplate(null);
            t.DataDef.SqlQueries.Add(new TSqlQuery("dbo.Archive", "SELECT Name, Balance, Created FROM dbo.Customers WHERE Active = 1", false));
            // A query with no statement is skipped, by the count as by the dump.
            t.DataDef.SqlQueries.Add(new TSqlQuery("dbo.Skipped", string.Empty, false));
            // Custom-query rows are written as "INSERT table" without INTO; Active = 1 keeps
            // customers 1 and 3.
            Assert.Equal(new[]
            {
                "INSERT dbo.Archive (Name, Balance, Created) VALUES (N'Alfreds Futterkiste', 1250.50, '20200115 09:30:00')",
                "INSERT dbo.Archive (Name, Balance, Created) VALUES (N'Zoë Café', NULL, '20221231 23:59:59')",
            }, Inserts(Dump(t)));

            t = NewTemplate(null, "dbo.Customers");
            // A data-changing query is refused: exactly one error is raised and all three
            // customers are still in the table afterwards.
            t.DataDef.SqlQueries.Add(new TSqlQuery("dbo.Archive", "DELETE FROM dbo.Customers", false));
            Dump(t);
            Assert.Contains("Error running Sql Custom Query", Assert.Single(errors));
            Assert.Equal(3, Convert.ToInt32(Bririvo.Database.Operations.GetScalar(t.ConnDef.SqlInfo.CurrentConnection, "SELECT COUNT(0) FROM dbo.Customers")));
        }

        [Fact]
        public void AcceleratorOnAndOffGiveTheSameFile()
        {
            // With Created unchecked, the Customers table qualifies for the accelerator; Order
            // Lines does not.
            Action<Template> created = t => Find(t.DataDef.Tables, "dbo.Customers").FindColumn("Created").Checked = false;
            Template on = NewTemplate(null, "dbo.Customers", "dbo.Order Lines");
            created(on);
            Assert.True(Accelerator.CanUseAccelerator(on, Find(on.DataDef.Tables, "dbo.Customers")));
            Assert.False(Accelerator.CanUseAccelerator(on, Find(on.DataDef.Tables, "dbo.Order Lines")));
            string fast = Dump(on);

            Template off = NewTemplate(t => t.ConfigDef.EnableAcceleratorVersion = false, "dbo.Customers", "dbo.Order Lines");
            created(off);
            // Turning the accelerator off in the configuration must give a byte-for-byte identical
            // script.
            Assert.Equal(fast, Dump(off));
            Assert.Empty(errors);
            Assert.Contains("VALUES (3, 'ZOE  ', N'Zoë Café', 'zoe@example.com', NULL, 1)", fast);
            // Employees does not qualify either.
            Assert.False(Accelerator.CanUseAccelerator(NewTemplate(null), Find(on.DataDef.Tables, "dbo.Employees")));
        }

        [Fact]
        public void ProgressReachesAHundredAndStopEndsTheDumpEarly()
        {
            var percentages = new List<int>();
            Dump(NewTemplate(null, "dbo.Customers", "dbo.Orders"), g => g.OnProgressStatusChange += (s, e) => percentages.Add(((ProgressStatus)s).CurrentGlobalPercentage));
            Assert.Equal(100, percentages.Last());
            // Percentages never go down and end at 100.
            Assert.Equal(percentages.OrderBy(p => p), percentages);

            File.Delete(Path.Combine(dir, "Sample.sql"));
            // Stopping at the first progress event leaves only the first Customers row written,
            // and Orders is never reached.
            string script = Dump(NewTemplate(null, "dbo.Customers", "dbo.Orders"), g => g.OnProgressStatusChange += (s, e) => g.Stop());
            Assert.Single(Inserts(script));
            Assert.DoesNotContain("dbo.Orders", script);

            // More rows than counted (added after the count) cap at a hundred.
            var progress = new ProgressStatus { MaxGlobalValueExpected = 2, MaxCurrentItemValueExpected = 1 };
            // An increment of 400 against expected totals of 2 and 1 is capped, so both
            // percentages read 100 rather than a larger number.
            progress.IncrementValue(400, null);
            Assert.Equal(100, progress.CurrentItemPercentage);
            Assert.Equal(100, progress.CurrentGlobalPercentage);
        }

        [Fact]
        public void NothingSelectedOrNoFolderIsAWarning()
        {
            // With nothing selected no file is written; with an empty folder path the dump stops
            // with a warning. Each case gives one warning and no error.
            Assert.Null(Dump(NewTemplate(null)));
            Template t = NewTemplate(null, "dbo.Customers");
            t.OutputDef.OutputDirPath = "";
            Dump(t);
            Assert.Equal(new[] { Language.Warnings_SelectAtLeastOneItem, Language.Warnings_FolderNotDefined }, warnings);
            Assert.Empty(errors);
        }
    }
}
