/*
 * Turns the checked tables, views and custom queries of a template into SQL script files, one
 * shared file or one file per item. The constructor makes sure a connection and non-null item
 * lists exist and configures the shared output stream. Dump then collects the items and checks the
 * settings. It builds the base file name and counts rows for progress. After that it writes each
 * table or view through DumpTable and each custom query through DumpCustomQueries, and finally
 * closes the stream. Rows become SQL literals in ProcessLine or in inline type checks. They gather
 * in a StringBuilder that is flushed to the stream periodically, while the Stopping flag,
 * messaging events and a log file in the user's documents folder carry status and errors.
 */
namespace SQLDumper.Engine
{
    using SQLDumper.Core.Dynamic;
    using SQLDumper.Core.Flush;
    using SQLDumper.Core.Helpers;
    using SQLDumper.Core.Structure;
    using static SQLDumper.Core.Types;
    using SQLDumper.Engine.Entities;
    using SQLDumper.Engine.Exceptions;
    using SqlDatabase = System.Data.SqlClient;
    using SQLDumper.Resources;
    using SQLDumper.Templates;
    using System;
    using System.Collections.Generic;
    using System.Data.SqlTypes;
    using System.Text;
    using Bririvo.Core.Handlers;
    using Bririvo.Database;    
    using MSFormats = Microsoft.SqlServer.Types;
    using CoreCommons = SQLDumper.Core.Commons;
    using CoreCommonsFilter = SQLDumper.Core.Commons.Filter;
    using BririvoUtilities = Bririvo.Utilities;

    /// <summary>
    /// Generator
    /// </summary>
    public class Generator
    {
        /// <summary>
        /// The main stream
        /// </summary>
        private OutputStream mainStream;

        /// <summary>
        /// The dump start date
        /// </summary>
        private DateTime dumpStartDate;

        /// <summary>
        /// Initializes a new instance of the <see cref="Generator"/> class
        /// </summary>
        /// <param name="currentTemplate">The current template</param>
        /// <param name="userInterfaceProductVersion">Version of the user interface product</param>
        /// <param name="userInterfaceProductTitle">Title of the user interface product</param>
        public Generator(Template currentTemplate, string userInterfaceProductVersion, string userInterfaceProductTitle)
        {
            // The template is stored first because every check below reads ConnDef and DataDef
            // through the CurrentTemplate property, and the checks change the template object
            // itself.
            this.CurrentTemplate = currentTemplate;
            this.UserInterfaceProductTitle = userInterfaceProductTitle;
            this.UserInterfaceProductVersion = userInterfaceProductVersion;

            // A connection is opened only when the template has no SqlInfo or SqlInfo holds no
            // connection; an existing connection is reused as it is, and the database name from
            // ConnDef goes along with it.
            if (this.CurrentTemplate.ConnDef.SqlInfo == null || this.CurrentTemplate.ConnDef.SqlInfo.CurrentConnection == null)
            {
                this.CurrentTemplate.ConnDef.SqlInfo = new SqlServerInfo(
                    Bririvo.Core.Sql.Connect.ToDatabase(this.CurrentTemplate.ConnDef.AuthMethod, this.CurrentTemplate.ConnDef.Server, this.CurrentTemplate.ConnDef.Username, this.CurrentTemplate.ConnDef.Password, this.CurrentTemplate.ConnDef.Database),
                    this.CurrentTemplate.ConnDef.Database);
            }

            // Null item lists are replaced by empty ones so the Count loops in GetTablesToDump,
            // GetViewsToDump, CheckNumberOfRowsToDump and Dump can run without null checks.
            if (this.CurrentTemplate.DataDef.Tables == null)
            {
                this.CurrentTemplate.DataDef.Tables = new List<Table>();
            }

            if (this.CurrentTemplate.DataDef.Views == null)
            {
                this.CurrentTemplate.DataDef.Views = new List<Table>();
            }

            if (this.CurrentTemplate.DataDef.SqlQueries == null)
            {
                this.CurrentTemplate.DataDef.SqlQueries = new List<TSqlQuery>();
            }

            // The stream is created once per Generator. Its encoding comes from the predefined
            // choice or the custom encoding, and its file size type and limit come from the
            // scripting options. DeleteOldFiles looks for numbered part files for the same reason.
            this.mainStream = new OutputStream();
            this.mainStream.EncodingType = CoreCommons.Find.CurrentEncoding(this.CurrentTemplate.OutputDef.PredefinedEncoding, this.CurrentTemplate.OutputDef.Encoding);
            this.mainStream.FileSizeType = this.CurrentTemplate.ScriptOptDef.FileSizeType;
            this.mainStream.MaxFileSize = this.CurrentTemplate.ScriptOptDef.MaxFileSize;
        }

        /// <summary>
        /// Common messaging event. Just to give feedback on processing, options that wants to see a messaging responds to this
        /// </summary>
        public MessagingEventHandler OnMessaging { get; set; }

        /// <summary>
        /// Create standard dump error event, in case of error dumping obj
        /// </summary>
        public Handlers.DumpErrorEventHandler OnDumpError { get; set; }

        /// <summary>
        /// Create standard dump warning event, in case of error dumping obj
        /// </summary>
        public Handlers.DumpErrorEventHandler OnDumpWarning { get; set; }

        /// <summary>
        /// Progress status is used to give feedback on processing even when there aren't enough information to give a valid progress status of current processing, options that wants to see a feedback of processing responds to this
        /// </summary>
        public Handlers.ProgressStatusEventHandler OnProgressStatusChange { get; set; }

        /// <summary>
        /// Current command progress status
        /// </summary>
        public ProgressStatus CurrentProgressStatus { get; set; }

        /// <summary>
        /// Gets or sets name of the file
        /// </summary>
        private string FileName { get; set; }

        /// <summary>
        /// Gets or sets name of the database
        /// </summary>
        private string DatabaseName { get; set; }

        /// <summary>
        /// Gets or sets title of the user interface product
        /// </summary>
        private string UserInterfaceProductTitle { get; set; }

        /// <summary>
        /// Gets or sets version of the user interface product
        /// </summary>
        private string UserInterfaceProductVersion { get; set; }

        /// <summary>
        /// Gets or sets current template
        /// </summary>
        private Template CurrentTemplate { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether stopping
        /// </summary>
        private bool Stopping { get; set; }

        /// <summary>
        /// Dispose
        /// </summary>
        public void Dispose()
        {
            // Dump calls this in its finally block, so each instance writes through its stream for
            // one Dump call only; a second call finds mainStream null and returns without doing
            // anything.
            if (this.mainStream != null)
            {
                this.mainStream.Close();
                this.mainStream = null;
            }
        }

        /// <summary>
        /// Stop dump
        /// </summary>
        public void Stop()
        {
            // Only the flag is set. Dump checks it before each item and query, and the dump
            // methods check it before each row. The buffered rows, the constraint rollback script
            // and the identity-off statement are still written after a stop.
            this.Stopping = true;
        }

        /// <summary>
        /// Dump database to sql file
        /// </summary>
        public void Dump()
        {
            Table currentObject = null;
            int index = 0;
            
            // The flag is cleared at the start so an earlier Stop does not cancel this run.
            this.Stopping = false;

            try
            {
                // The start time is copied into the new progress status by
                // CheckNumberOfRowsToDump.
                this.dumpStartDate = DateTime.Now;
                this.CallMessagingEvent(Language.Message_Start);

                // Tables come first, sorted on the server when SortTable is set, and views follow
                // them in template order; only checked items are included.
                List<Table> itemsToDump = this.GetTablesToDump();
                itemsToDump.AddRange(this.GetViewsToDump());
                
                // The check fails only when there are no checked tables or views and the query
                // list is empty. The constructor guarantees that the list is not null.
                // DumpException is caught below as a warning, which raises OnDumpWarning and
                // writes nothing to the error log.
                if (itemsToDump.Count == 0 && this.CurrentTemplate.DataDef.SqlQueries != null && this.CurrentTemplate.DataDef.SqlQueries.Count == 0)
                {
                    throw new DumpException(Language.Warnings_SelectAtLeastOneItem);
                }

                // SetInitialFileName prefixes this path directly to the file name, so it must be
                // set before the name is built.
                if (string.IsNullOrEmpty(this.CurrentTemplate.OutputDef.OutputDirPath))
                {
                    throw new DumpException(Language.Warnings_FolderNotDefined);
                }

                // The database name is read from the live connection and is used both as the
                // default file name and in every file header.
                this.DatabaseName = DbHelper.GetDBName(this.CurrentTemplate.ConnDef.SqlInfo.CurrentConnection);

                // FileName is set here, before any DeleteOldFiles call or per-table name, because
                // all of them are built from it.
                this.SetInitialFileName();

                // In single-file mode old files are deleted once, here, and not per table. The
                // empty Write is issued while the file header is set, before DumpTable replaces
                // Header with each table header.
                if (!this.CurrentTemplate.ScriptOptDef.OneFileByTable)
                {
                    this.DeleteOldFiles(this.FileName);

                    this.mainStream.FileNameInUse = this.FileName;
                    this.mainStream.Header = Utility.GetFileHeader(this.DatabaseName, string.Empty, this.CurrentTemplate.ScriptOptDef.HeaderIncludesExecutionDate, this.UserInterfaceProductTitle, this.UserInterfaceProductVersion) + Environment.NewLine;
                    this.mainStream.Write(string.Empty);
                }

                // This must run before the item loop. It creates CurrentProgressStatus, which
                // DumpTable uses, and sets NumberOfRowsToDump on each item; DumpTable reads no
                // data for an item whose count is zero. A failed count throws
                // ApplicationException, which the general catch reports, and that ends the whole
                // dump.
                this.CheckNumberOfRowsToDump(itemsToDump);

                this.CallMessagingEvent(Language.Message_Dumping);
                // After a stop the loop still runs to the end but skips each item. DoEvents lets
                // Windows Forms process pending messages, such as a click that calls Stop, during
                // the long loop.
                for (index = 0; index < itemsToDump.Count; index++)
                {
                    if (!this.Stopping)
                    {
                        currentObject = itemsToDump[index];
                        this.DumpTable(this.CurrentTemplate, currentObject);
                    }

                    System.Windows.Forms.Application.DoEvents();
                }

                // Custom queries are dumped only after all tables and views, into the same stream.
                for (index = 0; index < this.CurrentTemplate.DataDef.SqlQueries.Count; index++)
                {
                    if (!this.Stopping)
                    {
                        this.DumpCustomQueries(this.CurrentTemplate, this.CurrentTemplate.DataDef.SqlQueries[index]);
                    }

                    System.Windows.Forms.Application.DoEvents();
                }

                this.CallMessagingEvent(Language.Message_EndProcessing);

                // The progress is completed only on the normal path; a thrown exception skips
                // this.
                if (this.CurrentTemplate.ConfigDef.EnableProgressStatus)
                {
                    this.CurrentProgressStatus.Complete(this.OnProgressStatusChange);
                }
            }
            catch (DumpException ex)
            {
                // Validation failures raised as DumpException are reported as warnings only,
                // without a log entry.
                this.CallWarningEvent(ex.Message);
            }
            catch (Exception ex)
            {
                // Any other failure is logged and raised as an error under the object name "Dump",
                // and the rest of the dump is abandoned.
                this.CallErrorEvent("Dump", Language.Errors_InitializingDump, ex.Message);
            }
            finally
            {
                // The stream is closed on every path, including after a warning or an error.
                this.Dispose();
            }
        }

        /// <summary>
        /// Dump Table Info
        /// </summary>
        /// <param name="currentTemplate">The current template</param>
        /// <param name="ti">The table Info</param>
        private void DumpTable(Template currentTemplate, Table ti)
        {
            // The reader stays null when the table has no rows to dump; the finally block checks
            // for that.
            SqlDatabase.SqlDataReader dr = null;
            StringBuilder statementBuffer = new StringBuilder();
            bool hasOwnConstraints = false;
            string constraintScript = string.Empty;
            string constraintRollBackScript = string.Empty;
            // Counts the rows appended for this table. In the loop it still holds the number of
            // rows before the current one.
            long rowInsertedCount = 0;
            // Recomputed only when rows are expected; with zero rows no data is read, so the
            // default has no effect.
            bool useAccelerator = true;
            // A default instance lets the WarningMessage check below run even when no query is
            // built for an empty table.
            ConstructSqlQueryInfo sqlQueryInfo = new ConstructSqlQueryInfo();

            try
            {
                this.CallMessagingEvent(Utility.Embrace(ti.Name));
                if (this.CurrentTemplate.ConfigDef.EnableProgressStatus)
                {
                    // Per-item progress is measured against the count from
                    // CheckNumberOfRowsToDump.
                    this.CurrentProgressStatus.CurrentItem = ti.Name;
                    this.CurrentProgressStatus.MaxCurrentItemValueExpected = ti.NumberOfRowsToDump;
                }

                // In one-file-per-table mode each item gets its own name, base name plus "." plus
                // BigName. For example, base "C:\out\Sales" and BigName X give "C:\out\Sales.X".
                // Old files of that name, with their numbered parts, are deleted first.
                if (this.CurrentTemplate.ScriptOptDef.OneFileByTable)
                {
                    string tableFileName = this.FileName + "." + ti.BigName;
                    this.DeleteOldFiles(tableFileName);
                    this.mainStream.FileNameInUse = tableFileName;
                    this.mainStream.Header = Utility.GetFileHeader(this.DatabaseName, ti.BigName, this.CurrentTemplate.ScriptOptDef.HeaderIncludesExecutionDate, this.UserInterfaceProductTitle, this.UserInterfaceProductVersion) + Environment.NewLine;
                }
                else
                {
                    // In single-file mode only the header changes, so the table's rows follow a
                    // table header in the shared file.
                    this.mainStream.Header = Utility.TableHeader(ti.BigName);
                }

                if (ti.NumberOfRowsToDump > 0)
                {
                    // The accelerator check decides the row format. With it, the server query
                    // returns a ready value list in column 0. Without it, the query returns raw
                    // columns that ProcessLine formats.
                    useAccelerator = Accelerator.CanUseAccelerator(this.CurrentTemplate, ti);
                    sqlQueryInfo = Inspector.ConstructSqlQuery(this.CurrentTemplate, ti, useAccelerator);

                    // Every behaviour other than AddAllRecords needs a primary key, because
                    // ProcessLine places key values into the update command. The exception is
                    // caught below, so only this table is skipped.
                    if (!this.CurrentTemplate.ScriptOptDef.ExecutingBehaviour.Equals(ScriptingOptionsDef.ScriptingBehaviour.AddAllRecords) && !sqlQueryInfo.HasPrimaryKey)
                    {
                        throw new Exception(string.Format("Table {0} must have a primary key", ti.BigName));
                    }

                    // The reader is opened only for tables with a positive row count, which keeps
                    // dr non-null in the data branch below.
                    dr = Operations.GetDataReader(this.CurrentTemplate.ConnDef.SqlInfo.CurrentConnection, sqlQueryInfo.SqlQuery);    
                }

                // A warning from query construction is written into the script itself. Setting the
                // count to zero skips the data branch, and a reader that is already open is closed
                // in finally.
                if (!string.IsNullOrEmpty(sqlQueryInfo.WarningMessage))
                {
                    this.mainStream.Write(sqlQueryInfo.WarningMessage);
                    ti.NumberOfRowsToDump = 0;
                }

                // When the count is positive and no warning was found, the reader was opened
                // above, so dr is not null when HasRows is read.
                if (ti.NumberOfRowsToDump > 0 && dr.HasRows)
                {
                    // SET NOCOUNT ON is written once per table, before its identity and constraint
                    // statements.
                    if (this.CurrentTemplate.ScriptOptDef.SetNoCountOnOption)
                    {
                        this.mainStream.Write(DbQueries.SetNoCountOn());
                    }

                    // Identity insert is turned on for tables only when the table has an identity
                    // column and the query asks for it. For views it follows the template option
                    // instead. The identity-off step after the loop matches the same condition.
                    if ((ti.Type.Equals(TableType.Table) && ti.IsIdentity && sqlQueryInfo.InsertIdentityOnStatement) || (ti.Type.Equals(TableType.View) && this.CurrentTemplate.ScriptOptDef.SetIdentityOnOff))
                    {
                        this.mainStream.Write(DbQueries.SetIdentityOn(ti.BigName));
                    }

                    // The constraint script and its rollback come back through ref parameters. The
                    // script is written before the rows and the rollback after them, so every row
                    // sits between the two.
                    hasOwnConstraints = Inspector.GetOwnConstraintsString(this.CurrentTemplate, ti, ref constraintScript, ref constraintRollBackScript);
                    if (hasOwnConstraints)
                    {
                        this.mainStream.Write(constraintScript);
                    }

                    while (dr.Read())
                    {
                        // A stop ends the loop after the current row is complete; the rows
                        // buffered so far are still written below.
                        if (this.Stopping)
                        {
                            break;
                        }

                        // Without the accelerator each row is formatted column by column in
                        // ProcessLine, which also applies the executing behaviour. With it, the
                        // server's ready value list from column 0 goes straight after the insert
                        // prefix.
                        if (!useAccelerator)
                        {
                            statementBuffer.Append(this.ProcessLine(ti, dr, sqlQueryInfo));
                        }
                        else
                        {
                            statementBuffer.Append(sqlQueryInfo.InsertIntoStatement + "VALUES (" + dr[0] + ")" + Environment.NewLine);
                        }

                        // A separator follows every Nth statement: with N = 100, the statements
                        // 100, 200 and so on. The count is still the number before this row.
                        if (this.CurrentTemplate.ScriptOptDef.SetGOEachNStatements > 0 && (rowInsertedCount + 1) % this.CurrentTemplate.ScriptOptDef.SetGOEachNStatements == 0)
                        {
                            statementBuffer.Append(Constants.RegisterSeparator);
                        }

                        // The buffer is flushed when the count before this row is a positive
                        // multiple of FlushBufferFrequency. With a frequency of 1000, the first
                        // flush happens on the row where the count is 1000 and carries 1001 rows;
                        // each later flush carries 1000 rows. A frequency of zero makes the modulo
                        // throw, which the catch reports as a table error.
                        if (rowInsertedCount % this.CurrentTemplate.ConfigDef.FlushBufferFrequency == 0 && rowInsertedCount >= this.CurrentTemplate.ConfigDef.FlushBufferFrequency)
                        {
                            this.mainStream.Write(statementBuffer.ToString());
                            this.CallMessagingEvent(ti.Name + " " + Utility.Embrace(rowInsertedCount.ToString()));

                            statementBuffer = new StringBuilder();
                        }

                        // Progress moves by one for each row read, including rows whose
                        // ProcessLine failed and returned an empty string.
                        if (this.CurrentTemplate.ConfigDef.EnableProgressStatus)
                        {
                            this.CurrentProgressStatus.IncrementValue(1, this.OnProgressStatusChange);
                        }

                        // The count is raised only after the separator and flush checks, which
                        // rely on the earlier value.
                        rowInsertedCount++;
                        System.Windows.Forms.Application.DoEvents();
                    }

                    // The final count is reported and whatever is left in the buffer is written,
                    // even after a stop.
                    this.CallMessagingEvent(ti.Name + " " + Utility.Embrace(rowInsertedCount.ToString()));
                    this.mainStream.Write(statementBuffer.ToString());

                    // The rollback goes after all rows, to undo the constraint script written
                    // before them.
                    if (hasOwnConstraints)
                    {
                        this.mainStream.Write(constraintRollBackScript);
                    }

                    // The same condition as for identity on, so every SET IDENTITY_INSERT ON
                    // written here gets its matching OFF.
                    if ((ti.Type.Equals(TableType.Table) && ti.IsIdentity && sqlQueryInfo.InsertIdentityOnStatement) || (ti.Type.Equals(TableType.View) && this.CurrentTemplate.ScriptOptDef.SetIdentityOnOff))
                    {
                        this.mainStream.Write(DbQueries.SetIdentityOff(ti.BigName));
                    }
                }
                else
                {
                    // Tables with no rows, with no reader rows, or with a warning still get an
                    // empty Write after their Header was set.
                    this.mainStream.Write(string.Empty);
                }

                // The item is marked complete whether its rows all ran or a stop ended the loop
                // early.
                if (this.CurrentTemplate.ConfigDef.EnableProgressStatus)
                {
                    this.CurrentProgressStatus.SetItemCompletion(this.OnProgressStatusChange);
                }
            }
            catch (Exception ex)
            {
                // A failure is logged and raised per table. Dump's loop then goes on with the next
                // item.
                this.CallErrorEvent(ti.BigName, Language.Errors_DumpTable, ex.Message);
            }
            finally
            {
                // The reader is closed on every path, including after a thrown exception.
                if (dr != null)
                {
                    dr.Close();
                    dr.Dispose();
                }
            }
        }

        /// <summary>
        /// Dump Custom Queries Info
        /// </summary>
        /// <param name="currentTemplate">The current template</param>
        /// <param name="sqlQueryObj">The Sql Query Obj Info</param>
        private void DumpCustomQueries(Template currentTemplate, TSqlQuery sqlQueryObj)
        {
            SqlDatabase.SqlDataReader dr = null;
            StringBuilder statementBuffer = new StringBuilder();
            // Rebuilt for each row, so each statement holds only that row's values.
            StringBuilder rowContent = null;

            int index = 0;
            string insertIntoStatement = string.Empty;
            string columnValue = string.Empty;
            long rowInsertedCount = 0;
            // The column list is taken from the first row only and is then reused for every
            // statement of this query.
            bool firstColumnProcessed = false;

            try
            {
                // A query with no table name or no statement is skipped without any message,
                // matching its exclusion from the row count.
                if (!string.IsNullOrEmpty(sqlQueryObj.TableName) && !string.IsNullOrEmpty(sqlQueryObj.TSqlStatement))
                {
                    this.CallMessagingEvent(Utility.Embrace(sqlQueryObj.TableName));
                    if (this.CurrentTemplate.ConfigDef.EnableProgressStatus)
                    {
                        this.CurrentProgressStatus.CurrentItem = sqlQueryObj.TableName;
                        this.CurrentProgressStatus.MaxCurrentItemValueExpected = sqlQueryObj.NumberOfRowsToDump;
                    }

                    // The statement is checked before any file is named or written; if the check
                    // throws, the outer catch reports the query error and nothing is written for
                    // it.
                    Inspector.CheckSqlQuery(sqlQueryObj.TSqlStatement);
                    if (this.CurrentTemplate.ScriptOptDef.OneFileByTable)
                    {
                        // Files are named the same way as for tables, but with the query's
                        // TableName in place of BigName.
                        string tableFileName = this.FileName + "." + sqlQueryObj.TableName;
                        this.DeleteOldFiles(tableFileName);
                        this.mainStream.FileNameInUse = tableFileName;
                        this.mainStream.Header = Utility.GetFileHeader(this.DatabaseName, sqlQueryObj.TableName, this.CurrentTemplate.ScriptOptDef.HeaderIncludesExecutionDate, this.UserInterfaceProductTitle, this.UserInterfaceProductVersion) + Environment.NewLine;
                    }
                    else
                    {
                        this.mainStream.Header = Utility.TableHeader(sqlQueryObj.TableName);
                    }

                    // TableName is used verbatim as the insert target: "Archive" gives "INSERT
                    // Archive ", followed later by the column list from the first row.
                    insertIntoStatement = "INSERT " + sqlQueryObj.TableName + " ";
                    
                    try
                    {
                        // Opening the reader has its own catch so a failing statement is reported
                        // as a T-SQL error. The return skips the rest, and finally still runs with
                        // dr null.
                        dr = Operations.GetDataReader(this.CurrentTemplate.ConnDef.SqlInfo.CurrentConnection, sqlQueryObj.TSqlStatement);
                    }
                    catch (Exception ex)
                    {
                        this.CallErrorEvent(sqlQueryObj.TableName, Language.Errors_TSqlError, ex.Message);
                        return;
                    }

                    if (dr.HasRows)
                    {
                        // Identity handling here follows only the template option, because a
                        // custom query has no column metadata to check for an identity column.
                        if (this.CurrentTemplate.ScriptOptDef.SetIdentityOnOff)
                        {
                            this.mainStream.Write(DbQueries.SetIdentityOn(sqlQueryObj.TableName));
                        }

                        while (dr.Read())
                        {
                            if (this.Stopping)
                            {
                                break;
                            }

                            if (!firstColumnProcessed)
                            {
                                // The column information is read from the open reader after the
                                // first Read and appended once to the prefix.
                                insertIntoStatement += Inspector.GetCustomQueryColumnInformation(this.CurrentTemplate, dr);

                                firstColumnProcessed = true;
                            }

                            rowContent = new StringBuilder();

                            // Values are mapped by their runtime .NET type name, because custom
                            // queries carry no template column types.
                            for (index = 0; index < dr.FieldCount; index++)
                            {
                                // SQL NULL becomes the unquoted keyword NULL for every column
                                // type.
                                if (dr[index].GetType().ToString() == "System.DBNull")
                                {
                                    columnValue = "NULL";
                                }
                                else if ((dr[index].GetType().ToString() == "System.Int16") || (dr[index].GetType().ToString() == "System.Int32") || (dr[index].GetType().ToString() == "System.Int64") || (dr[index].GetType().ToString() == "System.Double") || (dr[index].GetType().ToString() == "System.Decimal") || (dr[index].GetType().ToString() == "System.Byte"))
                                {
                                    // Numbers are printed in the current culture, then commas and
                                    // the culture's currency decimal separator become dots. For
                                    // example, 12,5 from a comma culture becomes 12.5.
                                    columnValue = dr[index].ToString().Replace(",", ".").Replace(System.Windows.Forms.Application.CurrentCulture.NumberFormat.CurrencyDecimalSeparator, ".");
                                }
                                else if (dr[index].GetType().ToString() == "System.String")
                                {
                                    // Every string becomes a Unicode literal with single quotes
                                    // doubled: it's becomes N'it''s'.
                                    columnValue = "N'" + dr[index].ToString().Replace("'", "''") + "'";
                                }
                                else if (dr[index].GetType().ToString() == "System.DateTimeOffset")
                                {
                                    columnValue = "'" + BririvoUtilities.Format.DateTimeOffset((DateTimeOffset)dr[index], this.CurrentTemplate.ScriptOptDef.IgnoreTimeInDateTime) + "'";
                                }
                                else if (dr.GetDataTypeName(index) == "date")
                                {
                                    // This check by SQL type name comes before the DateTime check
                                    // because date columns also arrive as System.DateTime. Here
                                    // the time part is always dropped, whatever
                                    // IgnoreTimeInDateTime says.
                                    columnValue = "'" + BririvoUtilities.Format.Date((System.DateTime)dr[index], true) + "'";
                                }
                                else if (dr[index].GetType().ToString() == "System.DateTime")
                                {
                                    // Other DateTime values keep or drop their time as
                                    // IgnoreTimeInDateTime says.
                                    columnValue = "'" + BririvoUtilities.Format.Date((System.DateTime)dr[index], this.CurrentTemplate.ScriptOptDef.IgnoreTimeInDateTime) + "'";
                                }
                                else if (dr[index].GetType().ToString() == "System.TimeSpan")
                                {
                                    columnValue = "'" + BririvoUtilities.Format.Time((TimeSpan)dr[index]) + "'";
                                }
                                else if (dr[index].GetType().ToString() == "System.Byte[]")
                                {
                                    // Binary values go through BinaryToHex and are written without
                                    // quotes.
                                    columnValue = CoreCommons.Commons.BinaryToHex((byte[])dr[index]);
                                }
                                else if (dr[index].GetType().ToString() == "System.Boolean")
                                {
                                    // Booleans become 1 or 0.
                                    columnValue = System.Convert.ToInt32(Convert.ToBoolean(dr[index])).ToString();
                                }
                                else if (dr[index].GetType().ToString() == "System.Guid")
                                {
                                    columnValue = "'" + dr[index] + "'";
                                }
                                else
                                {
                                    // Any other type is quoted with single quotes doubled, without
                                    // the N prefix.
                                    columnValue = "'" + dr[index].ToString().Replace("'", "''") + "'";
                                }

                                rowContent.Append(columnValue);
                                // A comma goes between values but not after the last one, so no
                                // trimming is needed here, unlike ProcessLine.
                                if (index < dr.FieldCount - 1)
                                {
                                    rowContent.Append(", ");
                                }
                            }

                            // Each statement is the shared prefix, then VALUES with this row's
                            // list, then a newline.
                            statementBuffer.Append(insertIntoStatement);
                            statementBuffer.Append("VALUES (" + rowContent.ToString() + ")");
                            statementBuffer.Append(Environment.NewLine);

                            // Separator, flush and progress follow the same counting rules as in
                            // DumpTable, with the count still holding the rows before this one.
                            if (this.CurrentTemplate.ScriptOptDef.SetGOEachNStatements > 0 && (rowInsertedCount + 1) % this.CurrentTemplate.ScriptOptDef.SetGOEachNStatements == 0)
                            {
                                statementBuffer.Append(Constants.RegisterSeparator);
                            }

                            if (rowInsertedCount % this.CurrentTemplate.ConfigDef.FlushBufferFrequency == 0 && rowInsertedCount >= this.CurrentTemplate.ConfigDef.FlushBufferFrequency)
                            {
                                this.mainStream.Write(statementBuffer.ToString());
                                this.CallMessagingEvent(sqlQueryObj.TableName + " " + Utility.Embrace(rowInsertedCount.ToString()));

                                statementBuffer = new StringBuilder();
                            }

                            if (this.CurrentTemplate.ConfigDef.EnableProgressStatus)
                            {
                                this.CurrentProgressStatus.IncrementValue(1, this.OnProgressStatusChange);
                            }

                            rowInsertedCount++;
                            System.Windows.Forms.Application.DoEvents();
                        }

                        this.CallMessagingEvent(sqlQueryObj.TableName + " " + Utility.Embrace(rowInsertedCount.ToString()));
                        this.mainStream.Write(statementBuffer.ToString());

                        // Identity off is written under the same option as identity on, after the
                        // remaining buffer.
                        if (this.CurrentTemplate.ScriptOptDef.SetIdentityOnOff)
                        {
                            this.mainStream.Write(DbQueries.SetIdentityOff(sqlQueryObj.TableName));
                        }
                    }
                    else
                    {
                        this.mainStream.Write(string.Empty);
                    }

                    // The reader is closed here on the normal path and again in finally.
                    dr.Close();
                }
            }
            catch (Exception ex)
            {
                // Failures in checking or writing are reported under the query's table name, and
                // Dump moves on to the next query.
                this.CallErrorEvent(sqlQueryObj.TableName, Language.Errors_DumpQuery, ex.Message);
            }
            finally
            {
                if (dr != null)
                {
                    dr.Close();
                    dr.Dispose();
                }
            }
        }

        /// <summary>
        /// Getting the checked tables to dump
        /// </summary>
        /// <returns>A list of tables</returns>
        private List<Table> GetTablesToDump()
        {
            // Only checked tables are kept, in template order unless sorting is enabled.
            List<Table> itemsToDump = new List<Table>();
            int size = this.CurrentTemplate.DataDef.Tables.Count;
            Table item = null;

            for (int index = 0; index < size; index++)
            {
                item = this.CurrentTemplate.DataDef.Tables[index];
                if (item.Checked)
                {
                    itemsToDump.Add(item);
                }
            }

            // With SortTable set, the order comes from the server query in SortingTables instead
            // of template order.
            if (this.CurrentTemplate.ScriptOptDef.SortTable)
            {
                itemsToDump = this.SortingTables(itemsToDump);
            }

            return itemsToDump;
        }

        /// <summary>
        /// Getting the checked views to dump
        /// </summary>
        /// <returns>A list of views</returns>
        private List<Table> GetViewsToDump()
        {
            // Views use the same checked filter but are never sorted; Dump appends them after the
            // tables.
            List<Table> itemsToDump = new List<Table>();
            int size = this.CurrentTemplate.DataDef.Views.Count;
            Table item = null;

            for (int index = 0; index < size; index++)
            {
                item = this.CurrentTemplate.DataDef.Views[index];
                if (item.Checked)
                {
                    itemsToDump.Add(item);
                }
            }

            return itemsToDump;
        }

        /// <summary>
        /// Sort Current Tables
        /// </summary>
        /// <param name="currentTables">A list of tables</param>
        /// <returns>A sorted list of tables</returns>
        private List<Table> SortingTables(List<Table> currentTables)
        {
            SqlDatabase.SqlDataReader dr = null;
            // Starts as an empty Table so the catch has a BigName even when the failure comes
            // before the first row.
            Table objTable = new Table();
            List<Table> sortedTables = new List<Table>();

            try
            {
                this.CallMessagingEvent(Language.Message_SortingTables);
                // The reader returns TableId and TableName rows in the order the tables should be
                // dumped.
                dr = Operations.GetDataReader(this.CurrentTemplate.ConnDef.SqlInfo.CurrentConnection, DbHelper.SortTableSequence(currentTables));

                while (dr.Read())
                {
                    // This temporary Table exists only to show the name and carry the ID for the
                    // lookup below.
                    objTable = new Table(
                        Convert.ToInt32(dr["TableId"]), 
                        BririvoUtilities.Format.ToString(dr["TableName"]), 
                        this.CurrentTemplate.ScriptOptDef.AlwaysInsertBrackets);

                    this.CallMessagingEvent(objTable.Name);

                    // The temporary object is replaced by the matching template Table, found by
                    // ID. That way the dumped object keeps its columns, checked state and later
                    // row count.
                    objTable = CoreCommons.Find.Table(currentTables, objTable.ID);
                    sortedTables.Add(objTable);

                    ////Doing event
                    System.Windows.Forms.Application.DoEvents();
                }

                dr.Close();
            }
            catch (Exception ex)
            {
                // On failure the error is reported and the tables read so far are returned,
                // possibly none, so only those are dumped.
                this.CallErrorEvent(objTable.BigName, Language.Errors_SortingTables, ex.Message);
            }

            return sortedTables;
        }

        /// <summary>
        /// Process current line
        /// </summary>
        /// <param name="ti">The table Info</param>
        /// <param name="dr">The sql data reader</param>
        /// <param name="sqlQueryInfo">The construct sql query Info</param>
        /// <returns>line string</returns>
        private string ProcessLine(Table ti, SqlDatabase.SqlDataReader dr, ConstructSqlQueryInfo sqlQueryInfo)
        {
            StringBuilder currentRow = new StringBuilder();
            StringBuilder valuesColumnValues = new StringBuilder();
            StringBuilder updateColumnValues = new StringBuilder();
            Column objColumn = null;
            string columnValue = string.Empty;
            // The update statement from the query builder holds "#" + column name + "#"
            // placeholders that are filled with the key values of the current row.
            string updateCommand = sqlQueryInfo.UpdateStatement;
            string valuesColumnValuesString = string.Empty;
            string updateColumnValuesString = string.Empty;
            // Update pieces are collected only when the builder supplied an update statement.
            bool hasWhereStatement = !string.IsNullOrEmpty(updateCommand);
            object colValue = null;

            try
            {
                // The loop index runs from 1, so columns are read at index - 1.
                for (int index = 1; index <= ti.Columns.Count; index++)
                {
                    objColumn = ti.Columns[index - 1];
                    
                    // Unchecked columns are left out of both the VALUES list and the update
                    // pieces.
                    if (objColumn.Checked)
                    {
                        // The reader column is looked up by the name that UnsetBrackets returns
                        // for the column's stored name.
                        colValue = dr[CoreCommonsFilter.UnsetBrackets(objColumn.Name)];

                        // NULL is written unquoted whatever the column type.
                        if (colValue.GetType().FullName == "System.DBNull")
                        {
                            columnValue = "NULL";
                        }
                        else
                        {
                            // Values are mapped by the template column type rather than by the
                            // runtime type, so a wrong stored type leads to a cast failure that
                            // the catch turns into a row error.
                            switch (objColumn.Type)
                            {
                                case SQL.Int:
                                    // Numbers use the same culture cleanup as custom queries:
                                    // commas and the currency decimal separator become dots.
                                    columnValue = colValue.ToString().Replace(",", ".").Replace(System.Windows.Forms.Application.CurrentCulture.NumberFormat.CurrencyDecimalSeparator, ".");
                                    break;

                                case SQL.String:
                                    // Non-Unicode strings get plain quotes and Unicode strings get
                                    // the N prefix; both double their single quotes.
                                    columnValue = "'" + colValue.ToString().Replace("'", "''") + "'";
                                    break;

                                case SQL.StringUnicode:
                                    columnValue = "N'" + colValue.ToString().Replace("'", "''") + "'";
                                    break;

                                case SQL.DateTime:
                                    // DateTime columns follow IgnoreTimeInDateTime, while Date
                                    // columns below always drop the time.
                                    columnValue = "'" + BririvoUtilities.Format.Date((DateTime)colValue, this.CurrentTemplate.ScriptOptDef.IgnoreTimeInDateTime) + "'";
                                    break;

                                case SQL.Binary:
                                    columnValue = CoreCommons.Commons.BinaryToHex((byte[])colValue);
                                    break;

                                case SQL.Boolean:
                                    columnValue = Convert.ToInt32(Convert.ToBoolean(colValue)).ToString();
                                    break;

                                case SQL.GUID:
                                    columnValue = "'" + colValue.ToString() + "'";
                                    break;

                                case SQL.Date:
                                    columnValue = "'" + BririvoUtilities.Format.Date((DateTime)colValue, true) + "'";
                                    break;

                                case SQL.DateTimeOffset:
                                    columnValue = "'" + BririvoUtilities.Format.DateTimeOffset((DateTimeOffset)colValue, this.CurrentTemplate.ScriptOptDef.IgnoreTimeInDateTime) + "'";
                                    break;

                                case SQL.Time:
                                    columnValue = "'" + BririvoUtilities.Format.Time((TimeSpan)colValue) + "'";
                                    break;

                                case SQL.HierarchyId:
                                    MSFormats.SqlHierarchyId currentHierarchyId = (MSFormats.SqlHierarchyId)colValue;
                                    columnValue = "'" + currentHierarchyId.ToString() + "'";
                                    break;

                                case SQL.Geography:
                                    MSFormats.SqlGeography currentGeography = (MSFormats.SqlGeography)colValue;
                                    // Spatial values are rebuilt from their well-known text and
                                    // SRID; a point with SRID 4326 becomes
                                    // geography::STGeomFromText('POINT (...)', 4326).
                                    columnValue = "geography::STGeomFromText('" + currentGeography + "', " + currentGeography.STSrid + ")";
                                    break;

                                case SQL.Geometry:
                                    MSFormats.SqlGeometry currentGeometry = (MSFormats.SqlGeometry)colValue;
                                    columnValue = "geometry::STGeomFromText('" + currentGeometry + "', " + currentGeometry.STSrid + ")";
                                    break;

                                default:
                                    // The fallback quotes and escapes the value and also trims
                                    // surrounding spaces, which the string cases do not.
                                    columnValue = "'" + colValue.ToString().Replace("'", "''").Trim() + "'";
                                    break;
                            }
                        }

                        // Every value is followed by ", "; the last separator is cut off after the
                        // loop.
                        valuesColumnValues.Append(columnValue + ", ");
                        
                        if (hasWhereStatement)
                        {
                            // Primary key values fill their placeholders in the update command,
                            // and all other checked columns become "Name = value" items for the
                            // SET list.
                            if (objColumn.ConstraintType == ColumnConstraintType.PrimaryKey)
                            {
                                updateCommand = updateCommand.Replace("#" + objColumn.Name + "#", columnValue);
                            }
                            else
                            {
                                updateColumnValues.Append(objColumn.Name + " = " + columnValue + ", ");
                            }
                        }
                    }
                }

                // The trailing ", " is removed: "1, 'a', " becomes "1, 'a'". Only an empty buffer
                // is shorter than two characters.
                if (valuesColumnValues.Length >= 2)
                {
                    valuesColumnValuesString = valuesColumnValues.ToString().Substring(0, valuesColumnValues.Length - 2);
                }
                else
                {
                    valuesColumnValuesString = valuesColumnValues.ToString();
                }

                // The SET list is trimmed the same way; it stays empty when there is no update
                // statement or every checked column is a key.
                if (updateColumnValues.Length >= 2)
                {
                    updateColumnValuesString = updateColumnValues.ToString().Substring(0, updateColumnValues.Length - 2);
                }
                else
                {
                    updateColumnValuesString = updateColumnValues.ToString();
                }

                // GetSqlScript combines the INSERT text, the SET list and the filled update
                // command according to ExecutingBehaviour.
                currentRow.Append(Inspector.GetSqlScript(
                    this.CurrentTemplate.ScriptOptDef.ExecutingBehaviour,
                    ti.BigName,
                    sqlQueryInfo.InsertIntoStatement + "VALUES (" + valuesColumnValuesString + ")",
                    updateColumnValuesString,
                    updateCommand));
            }
            catch (Exception ex)
            {
                // On error nothing has been appended, so this row yields an empty string while the
                // table goes on with the next row.
                this.CallErrorEvent(ti.BigName, Language.Errors_ProcessingLine, ex.Message);
            }

            return currentRow.ToString();
        }

        /// <summary>
        /// Set initial filename based on current server, database and dump type
        /// </summary>
        private void SetInitialFileName()
        {
            // The base name is the custom output name when that option is set, otherwise the
            // database name.
            if (this.CurrentTemplate.OutputDef.CustomOutputFileName)
            {
                this.FileName = this.CurrentTemplate.OutputDef.OutputFileName;
            }
            else
            {
                this.FileName = this.DatabaseName;
            }

            // The directory is prefixed by plain concatenation: "C:\out\" + "Sales" gives
            // "C:\out\Sales". No file extension is added here.
            this.FileName = this.CurrentTemplate.OutputDef.OutputDirPath + this.FileName;
        }

        /// <summary>
        /// Check number of rows to dump using query parameters
        /// </summary>
        /// <param name="itemsToDump">The list of item to dump</param>
        private void CheckNumberOfRowsToDump(List<Table> itemsToDump)
        {
            // A new progress status is created for each dump, holding its start time and an
            // expected total that starts at zero.
            this.CurrentProgressStatus = new ProgressStatus();
            this.CurrentProgressStatus.ProgressStartDate = this.dumpStartDate;

            Column objColumn = null;
            string whereClause = string.Empty;
            string countQuery = string.Empty;
            int index = 0;
            int colIndex = 0;

            for (index = 0; index < itemsToDump.Count; index++)
            {
                countQuery = "SELECT COUNT(0) FROM " + itemsToDump[index].BigName;
                whereClause = string.Empty;

                // Checked columns with a filter are joined with AND. For example, Price "> 10" and
                // Qty "< 5" give "Price > 10 AND Qty < 5 AND ", and the last five characters are
                // cut below.
                for (colIndex = 0; colIndex < itemsToDump[index].Columns.Count; colIndex++)
                {
                    objColumn = itemsToDump[index].Columns[colIndex];
                    if (objColumn.Checked && !string.IsNullOrEmpty(objColumn.WhereClause))
                    {
                        whereClause = whereClause + objColumn.Name + " " + objColumn.WhereClause + " AND ";
                    }
                }

                if (!string.IsNullOrEmpty(whereClause))
                {
                    countQuery = countQuery + " WHERE " + whereClause.Substring(0, whereClause.Length - 5);
                }

                try
                {
                    // Any failure becomes an ApplicationException carrying the query text, which
                    // stops the whole dump through Dump's general catch.
                    itemsToDump[index].NumberOfRowsToDump = Convert.ToInt64(Operations.GetScalar(this.CurrentTemplate.ConnDef.SqlInfo.CurrentConnection, countQuery));
                }
                catch 
                { 
                    throw new ApplicationException("Error running Sql Query - [" + countQuery + "]"); 
                }

                // The global total adds up the rows of every table, view and counted custom query.
                this.CurrentProgressStatus.MaxGlobalValueExpected += itemsToDump[index].NumberOfRowsToDump;
            }

            for (colIndex = 0; colIndex < this.CurrentTemplate.DataDef.SqlQueries.Count; colIndex++)
            {
                // A query that the dump step skips, with no table name or statement, is not counted.
                if (string.IsNullOrEmpty(this.CurrentTemplate.DataDef.SqlQueries[colIndex].TableName) || string.IsNullOrEmpty(this.CurrentTemplate.DataDef.SqlQueries[colIndex].TSqlStatement))
                {
                    continue;
                }

                // The statement is wrapped as a derived table named customQuery. A statement that
                // SQL Server rejects inside a subquery, such as ORDER BY without TOP, fails here
                // and ends the dump.
                countQuery = "SELECT COUNT(0) FROM (" + this.CurrentTemplate.DataDef.SqlQueries[colIndex].TSqlStatement + ") customQuery ";
                try
                {
                    this.CurrentTemplate.DataDef.SqlQueries[colIndex].NumberOfRowsToDump = Convert.ToInt64(Operations.GetScalar(this.CurrentTemplate.ConnDef.SqlInfo.CurrentConnection, countQuery));
                }
                catch 
                { 
                    throw new ApplicationException("Error running Sql Custom Query - [" + countQuery + "]"); 
                }
                
                this.CurrentProgressStatus.MaxGlobalValueExpected += this.CurrentTemplate.DataDef.SqlQueries[colIndex].NumberOfRowsToDump;
            }
        }

        /// <summary>
        /// Delete Old files to prevent appending later on same file
        /// </summary>
        /// <param name="fileName">file name</param>
        private void DeleteOldFiles(string fileName)
        {
            bool partFound = true;
            int index = 0;

            try
            {
                // The unnumbered file is deleted first; File.Delete does not throw when the file
                // is missing.
                System.IO.File.Delete(fileName + Constants.FileExtension);
                // Part files are then removed in order, .01, .02, and so on, with index 3 written
                // as "03". The loop stops at the first missing number.
                while (partFound)
                {
                    index++;
                    if (System.IO.File.Exists(fileName + "." + BririvoUtilities.StringHelper.PadLeft(index.ToString(), 2, "0") + Constants.FileExtension))
                    {
                        System.IO.File.Delete(fileName + "." + BririvoUtilities.StringHelper.PadLeft(index.ToString(), 2, "0") + Constants.FileExtension);
                    }
                    else
                    {
                        partFound = false;
                    }
                }
            }
            catch (Exception ex)
            {
                // Failures are reported but not thrown, so the dump still goes on with this name.
                this.CallErrorEvent(fileName, Language.Errors_DeletingFile, ex.Message);
            }
        }

        /// <summary>
        /// Writes a exception message to log file in the user's personal documents folder
        /// </summary>
        /// <param name="exceptionMessage">The exception message</param>
        /// <param name="message">The message</param>
        private void WriteErrorLog(string exceptionMessage, string message)
        {
            // The log file is opened in append mode and closed on each call, so each error adds
            // one line with a timestamp, the object and message, and the exception text.
            System.IO.TextWriter tw = new System.IO.StreamWriter(Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\\SQLDumper.Engine.log", true);
            tw.WriteLine(DateTime.Now + " - " + message + " -- " + exceptionMessage);
            tw.Close();
        }

        /// <summary>
        /// Call messaging event
        /// </summary>
        /// <param name="message">The messaging text</param>
        private void CallMessagingEvent(string message)
        {
            // The handler runs on the calling thread, inside the dump loops.
            if (this.OnMessaging != null)
            {
                this.OnMessaging(this, new MessagingEventArgs(message));
            }
        }

        /// <summary>
        /// Call warning event
        /// </summary>
        /// <param name="exceptionMessage">Exception message</param>
        private void CallWarningEvent(string exceptionMessage)
        {
            // Warnings only raise the event; unlike errors, they are not written to the log file.
            if (this.OnDumpWarning != null)
            {
                this.OnDumpWarning(this, new Handlers.DumpErrorEventArgs(exceptionMessage));
            }
        }

        /// <summary>
        /// Call error event
        /// </summary>
        /// <param name="curObjectName">The current object name</param>
        /// <param name="programMessage">The program message</param>
        /// <param name="exceptionMessage">The exception message</param>
        private void CallErrorEvent(string curObjectName, string programMessage, string exceptionMessage)
        {
            // The error is logged before the event is raised, so it is recorded even when no
            // handler is attached.
            this.WriteErrorLog(exceptionMessage, curObjectName + ": " + programMessage);
            if (this.OnDumpError != null) 
            {
                this.OnDumpError(this, new Handlers.DumpErrorEventArgs(curObjectName + ": " + programMessage + Environment.NewLine + Utility.Embrace(exceptionMessage)));
            }
        }
    }
}
