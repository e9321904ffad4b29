using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text.RegularExpressions;
using Bririvo.Database;
using SQLDumper.Core.Helpers;
using SQLDumper.Core.Structure;
using SQLDumper.Engine.Entities;
using SQLDumper.Engine.Exceptions;
using SQLDumper.Resources;
using SQLDumper.Templates;
using static SQLDumper.Core.Types;
using Behaviour = SQLDumper.Templates.ScriptingOptionsDef.ScriptingBehaviour;
using CoreCommonsFilter = SQLDumper.Core.Commons.Filter;

namespace SQLDumper.Engine
{
    /// <summary>
    /// Builds the SQL the dump sends and the statements it writes, and checks custom queries.
    /// </summary>
    public class Inspector
    {
        /// <summary>
        /// String literals, bracketed or quoted names and comments: text in which a keyword changes
        /// nothing.
        /// </summary>
        private static readonly Regex Inert = new Regex(@"'[^']*'|\[[^\]]*\]|""[^""]*""|--[^\r\n]*|/\*.*?\*/", RegexOptions.Singleline);

        private static readonly Regex Reading = new Regex(@"^\s*\(*\s*(SELECT|WITH)\b", RegexOptions.IgnoreCase);

        private static readonly Regex Changing = new Regex(
            @"\b(INSERT|UPDATE|DELETE|MERGE|TRUNCATE|DROP|CREATE|ALTER|INTO|EXEC|EXECUTE|GRANT|REVOKE|DENY|BULK|BACKUP|RESTORE|DBCC|KILL|SHUTDOWN|WRITETEXT|UPDATETEXT|OPENROWSET)\b",
            RegexOptions.IgnoreCase);

        /// <summary>
        /// The SELECT that reads a table's checked columns (or, with the accelerator, one column
        /// holding each row's VALUES list), the INSERT prefix, and the key template and flags the
        /// chosen behaviour needs.
        /// </summary>
        public static ConstructSqlQueryInfo ConstructSqlQuery(Template currentTemplate, Table ti, bool useAccelerator)
        {
            ConstructSqlQueryInfo info = new ConstructSqlQueryInfo();
            Behaviour behaviour = currentTemplate.ScriptOptDef.ExecutingBehaviour;
            List<string> selectList = new List<string>();
            List<string> insertList = new List<string>();
            List<string> whereList = new List<string>();
            List<string> keyList = new List<string>();
            bool allChecked = true;
            bool keysChecked = true;
            bool identityChecked = false;

            foreach (Column column in ti.Columns)
            {
                if (column.ConstraintType == ColumnConstraintType.PrimaryKey)
                {
                    info.HasPrimaryKey = true;
                    keysChecked &= column.Checked;
                    keyList.Add(column.Name + " = #" + column.Name + "#");
                }

                if (!column.Checked)
                {
                    allChecked = false;
                    continue;
                }

                identityChecked |= column.IsIdentity;
                selectList.Add(useAccelerator ? Accelerator.ValueExpression(column, ServerName(column)) : ServerName(column));
                insertList.Add(column.Name);

                // The same filter as the row count of the dump: the stored name and the clause.
                if (!string.IsNullOrEmpty(column.WhereClause))
                {
                    whereList.Add(column.Name + " " + column.WhereClause);
                }
            }

            string orderBy = string.Join(", ", ti.Columns
                .Where(c => c.OrderByIndex > 0)
                .OrderBy(c => c.OrderByIndex)
                .Select(c => (ServerName(c) + " " + Translator.OrderByDirectionToString(c.OrderByDirection)).Trim()));

            info.SqlQuery = "SELECT " + (ti.Top > 0 ? "TOP " + ti.Top + " " : string.Empty)
                + string.Join(useAccelerator ? " + ', ' + " : ", ", selectList)
                + " FROM " + ti.BigName
                + (whereList.Count > 0 ? " WHERE " + string.Join(" AND ", whereList) : string.Empty)
                + (orderBy.Length > 0 ? " ORDER BY " + orderBy : string.Empty);

            // Identity values are written only when the identity column is dumped and rows are
            // inserted; SQL Server then wants IDENTITY_INSERT ON and a column list.
            info.InsertIdentityOnStatement = identityChecked && behaviour != Behaviour.OnlyUpdateRecords;
            bool columnListNeeded = currentTemplate.ScriptOptDef.AlwaysInsertColumnName || !allChecked || info.InsertIdentityOnStatement;
            info.InsertIntoStatement = "INSERT INTO " + ti.BigName + " " + (columnListNeeded ? "(" + string.Join(", ", insertList) + ") " : string.Empty);

            if (behaviour != Behaviour.AddAllRecords && info.HasPrimaryKey)
            {
                info.UpdateStatement = string.Join(" AND ", keyList);
            }

            // Rows that can't be written are skipped with a comment in the script; the query
            // still has to run, so it reads nothing.
            if (selectList.Count == 0)
            {
                info.WarningMessage = "-- " + ti.BigName + ": no column is selected." + Environment.NewLine;
            }
            else if (behaviour != Behaviour.AddAllRecords && info.HasPrimaryKey && !keysChecked)
            {
                info.WarningMessage = "-- " + ti.BigName + ": every primary key column must be selected to match existing rows." + Environment.NewLine;
            }

            if (info.WarningMessage.Length > 0)
            {
                info.SqlQuery = "SELECT TOP 0 * FROM " + ti.BigName;
            }

            return info;
        }

        /// <summary>
        /// One row's statement for the behaviour. whereStatement is the primary key condition with
        /// the row's values; updateValues the "column = value" list of the other columns.
        /// </summary>
        public static string GetSqlScript(Behaviour behaviour, string tableName, string insertStatement, string updateValues, string whereStatement)
        {
            string exists = "EXISTS (SELECT 1 FROM " + tableName + " WHERE " + whereStatement + ")";
            string update = "UPDATE " + tableName + " SET " + updateValues + " WHERE " + whereStatement;

            // With no column besides the key there is nothing to update.
            switch (behaviour)
            {
                case Behaviour.AddOnlyNewRecords:
                    return "IF NOT " + exists + Environment.NewLine + "\t" + insertStatement + Environment.NewLine;

                case Behaviour.AddNewAndUpdateExistingRecords:
                    if (string.IsNullOrEmpty(updateValues))
                    {
                        goto case Behaviour.AddOnlyNewRecords;
                    }

                    return "IF " + exists + Environment.NewLine + "\t" + update + Environment.NewLine
                        + "ELSE" + Environment.NewLine + "\t" + insertStatement + Environment.NewLine;

                case Behaviour.OnlyUpdateRecords:
                    return string.IsNullOrEmpty(updateValues) ? string.Empty : update + Environment.NewLine;

                default:
                    return insertStatement + Environment.NewLine;
            }
        }

        /// <summary>
        /// Reads the table's foreign keys to itself and, when there are any, gives the script that
        /// turns them off before the rows (a row may come before the row it points to) and the one
        /// that turns them on again after.
        /// </summary>
        public static bool GetOwnConstraintsString(Template currentTemplate, Table ti, ref string constraintScript, ref string constraintRollBackScript)
        {
            List<string> names = new List<string>();
            ConnectionDef def = currentTemplate.ConnDef;

            try
            {
                // The dump's reader holds the template's connection while this runs, so the
                // catalog is read over a connection of its own.
                using (SqlConnection conn = new SqlConnection(Bririvo.Core.Sql.Connect.BuildConnectionString(def.AuthMethod, def.Server, def.Username, def.Password, def.Database)))
                {
                    conn.Open();
                    Parameters parameters = new Parameters();
                    parameters.AddWithValue("@id", Convert.ToInt32(ti.ID));
                    using (SqlDataReader dr = Operations.GetDataReader(
                        conn,
                        "SELECT DISTINCT OBJECT_NAME(constid) AS name FROM sysforeignkeys WHERE fkeyid = @id AND rkeyid = @id",
                        parameters,
                        CommandType.Text))
                    {
                        while (dr.Read())
                        {
                            names.Add(CoreCommonsFilter.SetBrackets(dr.GetString(0), currentTemplate.ScriptOptDef.AlwaysInsertBrackets));
                        }
                    }

                    parameters.Dispose();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(Language.Errors_CheckingConstraints + " " + Utility.Embrace(ex.Message), ex);
            }

            if (names.Count == 0)
            {
                return false;
            }

            constraintScript = string.Concat(names.Select(n => "ALTER TABLE " + ti.BigName + " NOCHECK CONSTRAINT " + n + Environment.NewLine)) + Constants.RegisterSeparator;
            constraintRollBackScript = string.Concat(names.Select(n => "ALTER TABLE " + ti.BigName + " CHECK CONSTRAINT " + n + Environment.NewLine)) + Constants.RegisterSeparator;
            return true;
        }

        /// <summary>
        /// A custom query may only read: it has to start with SELECT or WITH and may hold no
        /// keyword that changes data or runs code, outside literals, names and comments.
        /// </summary>
        public static void CheckSqlQuery(string sqlQuery)
        {
            string code = Inert.Replace(sqlQuery ?? string.Empty, " ");
            Match keyword = Changing.Match(code);

            if (keyword.Success)
            {
                throw new DumpException(Language.Errors_KeywordNotAllowed + " " + Utility.Embrace(keyword.Value.ToUpperInvariant()));
            }

            if (!Reading.IsMatch(code))
            {
                string first = code.Trim().Split(new[] { ' ', '\t', '\r', '\n', '(' }, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault();
                throw new DumpException(Language.Errors_KeywordNotAllowed + " " + Utility.Embrace(first));
            }
        }

        /// <summary>
        /// The column list of a custom query's INSERT, from the names of the reader's columns.
        /// </summary>
        public static string GetCustomQueryColumnInformation(Template currentTemplate, SqlDataReader dr)
        {
            List<string> names = new List<string>();
            for (int index = 0; index < dr.FieldCount; index++)
            {
                names.Add(CoreCommonsFilter.SetBrackets(dr.GetName(index), currentTemplate.ScriptOptDef.AlwaysInsertBrackets));
            }

            return "(" + string.Join(", ", names) + ") ";
        }

        /// <summary>
        /// A column's name as the SELECT sends it: always bracketed, so any name is read.
        /// </summary>
        private static string ServerName(Column column)
        {
            return "[" + CoreCommonsFilter.UnsetBrackets(column.Name).Replace("]", "]]") + "]";
        }
    }
}
