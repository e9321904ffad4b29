/*
 * Checks how Inspector turns a Table and a Template into dump queries and INSERT/UPDATE script
 * text, how it screens user-written SQL, and when Accelerator may be used. Most tests start from
 * the four-column Items table and change column flags, then compare the exact strings Inspector
 * returns. This shows how selection, ordering, filters, identity and the scripting behaviour shape
 * the output.
 */
using System;
using SQLDumper.Core;
using SQLDumper.Core.Structure;
using SQLDumper.Engine;
using SQLDumper.Engine.Exceptions;
using SQLDumper.Resources;
using SQLDumper.Templates;
using Xunit;
using Behaviour = SQLDumper.Templates.ScriptingOptionsDef.ScriptingBehaviour;

namespace SQLDumper.Tests
{
    public class InspectorTests
    {
        /// <summary>
        /// Expected scripts are compared with Environment.NewLine endings, so they match the line
        /// breaks GetSqlScript writes.
        /// </summary>
        private static readonly string NL = Environment.NewLine;

        /// <summary>
        /// Builds dbo.Items with "id" as the key column (its true flag is the identity one the next
        /// test clears) and text columns of both kinds. With brackets true, schema, table and
        /// insert-list names come out bracketed ("[dbo].[Items]"); with false they are plain, while
        /// SELECT lists bracket column names either way.
        /// </summary>
        private static Table Items(bool brackets)
        {
            var t = new Table(1, "dbo", "Items", brackets);
            t.AddColumn("id", 1, "int", "PRIMARY KEY", true, "");
            t.AddColumn("name", 2, "nvarchar", "", false, "x");
            t.AddColumn("price", 3, "decimal", "", false, "");
            t.AddColumn("note", 4, "varchar", "", false, "x");
            return t;
        }

        /// <summary>
        /// A default Template with only the executing behaviour changed, so each test varies one
        /// setting.
        /// </summary>
        private static Template WithBehaviour(Behaviour behaviour)
        {
            var tpl = new Template();
            tpl.ScriptOptDef.ExecutingBehaviour = behaviour;
            return tpl;
        }

        /// <summary>
        /// Trace: Top 5 gives "TOP 5"; the filter on name gives "WHERE name LIKE 'A%'"; price is
        /// unchecked, so it leaves the SELECT and the INSERT list but still sorts first (index 1,
        /// descending), before note (index 2). Because a column is left out, the INSERT names its
        /// columns. The dumped identity id makes IDENTITY_INSERT needed. AddAllRecords needs no
        /// UPDATE match.
        /// </summary>
        [Fact]
        public void ConstructSqlQueryBuildsSelectWithTopWhereOrderAndInsertPrefix()
        {
            Table t = Items(false);
            t.Top = 5;
            t.Columns[1].WhereClause = "LIKE 'A%'";
            t.Columns[2].Checked = false;
            t.Columns[2].OrderByIndex = 1;
            t.Columns[2].OrderByDirection = Types.OrderByDirection.Descending;
            t.Columns[3].OrderByIndex = 2;

            var info = Inspector.ConstructSqlQuery(WithBehaviour(Behaviour.AddAllRecords), t, false);
            Assert.Equal("SELECT TOP 5 [id], [name], [note] FROM dbo.Items WHERE name LIKE 'A%' ORDER BY [price] DESC, [note]", info.SqlQuery);
            Assert.Equal("INSERT INTO dbo.Items (id, name, note) ", info.InsertIntoStatement);
            Assert.True(info.HasPrimaryKey);
            Assert.True(info.InsertIdentityOnStatement);
            Assert.Equal("", info.UpdateStatement);
            Assert.Equal("", info.WarningMessage);

            // With the last argument true, each row comes back as one line of SQL literals joined
            // by ", ". Numbers go through CONVERT to varchar(max), text has its quotes doubled and
            // is wrapped in quotes (N'...' for nvarchar), and nulls become NULL.
            info = Inspector.ConstructSqlQuery(WithBehaviour(Behaviour.AddAllRecords), t, true);
            Assert.Equal("SELECT TOP 5 ISNULL(CONVERT(varchar(max), [id]), 'NULL') + ', ' + ISNULL('N''' + REPLACE([name], '''', '''''') + '''', 'NULL')"
                + " + ', ' + ISNULL('''' + REPLACE([note], '''', '''''') + '''', 'NULL') FROM dbo.Items WHERE name LIKE 'A%' ORDER BY [price] DESC, [note]", info.SqlQuery);
        }

        [Fact]
        public void ConstructSqlQueryColumnListBracketsAndIdentity()
        {
            // All columns, no identity dumped and no option: no column list.
            Table t = Items(false);
            // Both the column's and the table's identity flags are cleared, so nothing asks for
            // IDENTITY_INSERT and the plain form without a column list is expected.
            t.Columns[0].IsIdentity = false;
            t.IsIdentity = false;
            Assert.Equal("INSERT INTO dbo.Items ", Inspector.ConstructSqlQuery(new Template(), t, false).InsertIntoStatement);

            var tpl = new Template();
            // AlwaysInsertColumnName forces the column list even when every column is dumped.
            tpl.ScriptOptDef.AlwaysInsertColumnName = true;
            Assert.Equal("INSERT INTO dbo.Items (id, name, price, note) ", Inspector.ConstructSqlQuery(tpl, t, false).InsertIntoStatement);

            // An identity column left out needs no IDENTITY_INSERT.
            t = Items(true);
            // Unchecking the identity column drops it from the SELECT and the INSERT list, and
            // IDENTITY_INSERT is no longer needed.
            t.Columns[0].Checked = false;
            var info = Inspector.ConstructSqlQuery(new Template(), t, false);
            Assert.False(info.InsertIdentityOnStatement);
            Assert.Equal("SELECT [name], [price], [note] FROM [dbo].[Items]", info.SqlQuery);
            Assert.Equal("INSERT INTO [dbo].[Items] ([name], [price], [note]) ", info.InsertIntoStatement);
        }

        [Fact]
        public void ConstructSqlQueryKeyTemplateAndWarnings()
        {
            Table t = Items(false);
            // Update-capable behaviours produce a key match template; "#id#" is filled from each
            // row's id value.
            var info = Inspector.ConstructSqlQuery(WithBehaviour(Behaviour.AddNewAndUpdateExistingRecords), t, false);
            Assert.Equal("id = #id#", info.UpdateStatement);
            Assert.True(info.InsertIdentityOnStatement);
            // OnlyUpdateRecords writes no INSERT, so identity inserts are never switched on even
            // though id is dumped.
            Assert.False(Inspector.ConstructSqlQuery(WithBehaviour(Behaviour.OnlyUpdateRecords), t, false).InsertIdentityOnStatement);

            var noKey = new Table(2, "dbo", "Log", false);
            noKey.AddColumn("line", 1, "varchar", "", false, "x");
            Assert.False(Inspector.ConstructSqlQuery(WithBehaviour(Behaviour.OnlyUpdateRecords), noKey, false).HasPrimaryKey);

            // A key column left out: rows can't be matched, so none are read.
            t.Columns[0].Checked = false;
            // The warning starts with "--", so it can stand in the script as an SQL comment; TOP 0
            // makes the query return no rows while keeping its shape.
            info = Inspector.ConstructSqlQuery(WithBehaviour(Behaviour.AddOnlyNewRecords), t, false);
            Assert.StartsWith("-- dbo.Items: ", info.WarningMessage);
            Assert.Equal("SELECT TOP 0 * FROM dbo.Items", info.SqlQuery);

            foreach (Column c in t.Columns)
            {
                c.Checked = false;
            }

            // With no column checked at all, the default behaviour also warns.
            Assert.StartsWith("-- dbo.Items: ", Inspector.ConstructSqlQuery(new Template(), t, false).WarningMessage);
        }

        [Fact]
        public void GetSqlScriptWritesEachBehaviour()
        {
            // Arguments are behaviour, table, INSERT text, SET list and WHERE key match; each
            // behaviour wraps the INSERT differently, and guarded statements are indented with a
            // tab.
            const string insert = "INSERT INTO dbo.T VALUES (1, 'a')";
            Assert.Equal(insert + NL, Inspector.GetSqlScript(Behaviour.AddAllRecords, "dbo.T", insert, "", ""));
            Assert.Equal("IF NOT EXISTS (SELECT 1 FROM dbo.T WHERE id = 1)" + NL + "\t" + insert + NL,
                Inspector.GetSqlScript(Behaviour.AddOnlyNewRecords, "dbo.T", insert, "v = 'a'", "id = 1"));
            Assert.Equal("IF EXISTS (SELECT 1 FROM dbo.T WHERE id = 1)" + NL + "\tUPDATE dbo.T SET v = 'a' WHERE id = 1" + NL + "ELSE" + NL + "\t" + insert + NL,
                Inspector.GetSqlScript(Behaviour.AddNewAndUpdateExistingRecords, "dbo.T", insert, "v = 'a'", "id = 1"));
            Assert.Equal("UPDATE dbo.T SET v = 'a' WHERE id = 1" + NL,
                Inspector.GetSqlScript(Behaviour.OnlyUpdateRecords, "dbo.T", insert, "v = 'a'", "id = 1"));

            // Only key columns: nothing to update.
            Assert.Equal("", Inspector.GetSqlScript(Behaviour.OnlyUpdateRecords, "dbo.T", insert, "", "id = 1"));
            Assert.StartsWith("IF NOT EXISTS", Inspector.GetSqlScript(Behaviour.AddNewAndUpdateExistingRecords, "dbo.T", insert, "", "id = 1"));
        }

        [Theory]
        [InlineData("SELECT * FROM dbo.T WHERE note = 'please update' -- drop")]
        [InlineData("with c AS (SELECT [Delete] FROM dbo.T) SELECT * FROM c")]
        [InlineData("(SELECT 1 AS a) /* insert */")]
        public void CheckSqlQueryLetsReadingQueriesPass(string sql)
        {
            // Passing means no exception: keywords inside string literals, comments or bracketed
            // names are not counted, and a WITH query is accepted.
            Inspector.CheckSqlQuery(sql);
        }

        [Theory]
        [InlineData("DELETE FROM dbo.T", "[DELETE]")]
        [InlineData("SELECT * INTO dbo.Copy FROM dbo.T", "[INTO]")]
        [InlineData("SELECT 1; drop TABLE dbo.T", "[DROP]")]
        [InlineData("sp_who", "[sp_who]")]
        public void CheckSqlQueryRefusesWhatChangesOrRuns(string sql, string keyword)
        {
            // The message is the localized text, a space and the keyword in brackets, upper-cased
            // for SQL keywords ("drop" gives [DROP]) and as written for an sp_ procedure name.
            var ex = Assert.Throws<DumpException>(() => Inspector.CheckSqlQuery(sql));
            Assert.Equal(Language.Errors_KeywordNotAllowed + " " + keyword, ex.Message);
        }

        [Fact]
        public void GetOwnConstraintsStringReportsAServerItCannotRead()
        {
            var tpl = new Template();
            tpl.ConnDef.AuthMethodDescription = "SQL Server Authentication";
            // Points at a local address and port where no server is expected to answer, so reading
            // constraints fails.
            tpl.ConnDef.Server = "127.0.0.1,1";
            tpl.ConnDef.Database = "Sample";
            string script = "", rollBack = "";
            var ex = Assert.Throws<ApplicationException>(() => Inspector.GetOwnConstraintsString(tpl, Items(false), ref script, ref rollBack));
            Assert.StartsWith(Language.Errors_CheckingConstraints + " [", ex.Message);
            // Both ref strings stay empty when the call fails.
            Assert.Equal("", script + rollBack);
        }

        [Fact]
        public void AcceleratorNeedsTheOptionAndPlainInserts()
        {
            var tpl = new Template();
            tpl.ConfigDef.EnableAcceleratorVersion = false;
            // Accelerator needs the configuration option, and AddOnlyNewRecords rules it out as
            // well.
            Assert.False(Accelerator.CanUseAccelerator(tpl, Items(false)));
            Assert.False(Accelerator.CanUseAccelerator(WithBehaviour(Behaviour.AddOnlyNewRecords), Items(false)));
        }
    }
}
