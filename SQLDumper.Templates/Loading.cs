/*
 * Reads the database's tables and views, with their columns, into the template's DataDef, tables
 * first and views second. Each load runs one query, chosen for the server version, on the
 * template's open connection. ProcessInfo then turns the flat rows, one per column, into Table
 * objects. The reader is closed on success and also before any exception is rethrown.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using SQLDumper.Core.Helpers;
using System.Windows.Forms;
using SQLDumper.Core.Structure;
using SQLDumper.Core.Commons;
using Bririvo.Database;
using Bririvo.Utilities;

namespace SQLDumper.Templates
{
    public class Loading
    {
        public static void FillTablesViewsTab(Template currentTemplate)
        {
            LoadTables(currentTemplate);
            LoadViews(currentTemplate);
        }

        public static void LoadTables(Template currentTemplate)
        {
            SqlDataReader dr = null;

            try
            {
                // The reader is closed on both paths, so the next query on this connection,
                // LoadViews after LoadTables, does not meet a reader still open; the list is
                // replaced, not merged.
                dr = Operations.GetDataReader(currentTemplate.ConnDef.SqlInfo.CurrentConnection, DbQueries.GetAllTables(currentTemplate.ConnDef.SqlInfo.ServerVersion));

                currentTemplate.DataDef.Tables = ProcessInfo(dr, currentTemplate);

                dr.Close();
                dr = null;
            }
            catch (Exception)
            {
                if (dr != null)
                {
                    dr.Close();
                }

                throw;
            }
        }

        public static void LoadViews(Template currentTemplate)
        {
            SqlDataReader dr = null;

            try
            {
                dr = Operations.GetDataReader(currentTemplate.ConnDef.SqlInfo.CurrentConnection, DbQueries.GetAllViews(currentTemplate.ConnDef.SqlInfo.ServerVersion));

                currentTemplate.DataDef.Views = ProcessInfo(dr, currentTemplate);
                foreach (Table view in currentTemplate.DataDef.Views)
                {
                    // ProcessInfo builds every entry the same way, so the view type is set here.
                    view.Type = SQLDumper.Core.Types.TableType.View;
                }

                dr.Close();
                dr = null;
            }
            catch (Exception)
            {
                if (dr != null)
                {
                    dr.Close();
                }

                throw;
            }
        }

        /// <summary>
        /// Rows must arrive grouped by table: a new Table starts whenever the name differs from the
        /// previous row's, and a column is added only if its name differs from the previous row's.
        /// Rows (A,c1),(A,c2),(A,c2),(B,c1) give A with c1 and c2, and B with c1; a table name that
        /// reappears later gives a second entry. A row that throws is skipped without notice, and
        /// DoEvents keeps the window responsive during long reads.
        /// </summary>
        static List<Table> ProcessInfo(SqlDataReader dr, SQLDumper.Templates.Template  tpl)
        {
            List<Table> tablesInfo = new List<Table>();
            Table ti = null;
            string lastTableName = string.Empty;
            string currentTableName = null;
            string lastColumnName = string.Empty;
            string currentColumnName = null;

            while (dr.Read())
            {
                try
                {
                    currentTableName = (string)dr["name"];
                    currentColumnName = (string)dr["name_column"];

                    if (currentTableName != lastTableName)
                    {
                        ti = new Table(Convert.ToInt32(dr["id"]), dr["owner"].ToString(), dr["name"].ToString(), tpl.ScriptOptDef.AlwaysInsertBrackets);

                        ti.AddColumn(currentColumnName, Convert.ToInt32(dr["colorder"]), dr["name_type"].ToString(), dr["CONSTRAINT_TYPE"].ToString(), Format.ToBoolean(dr["IsIdentity"]), Format.ToString(dr["collation"]));

                        tablesInfo.Add(ti);
                    }
                    //Agregando informacion de columnas para las tablas
                    else if (currentColumnName != lastColumnName)
                    {
                        ti.AddColumn(currentColumnName, Convert.ToInt32(dr["colorder"]), dr["name_type"].ToString(), dr["CONSTRAINT_TYPE"].ToString(), Format.ToBoolean(dr["IsIdentity"]), Format.ToString(dr["collation"]));
                    }
                    lastColumnName = currentColumnName;
                    lastTableName = currentTableName;
                }
                catch (Exception) //this should NOT happen, because column names are distincts
                { }
                Application.DoEvents();
            }
            return tablesInfo;
        }
    }
}
