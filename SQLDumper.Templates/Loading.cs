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
            List<Table> tablesInfo = new List<Table>();
            SqlDataReader dr = null;

            try
            {
                List<Table> tblList = new List<Table>();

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
            List<Table> tablesInfo = new List<Table>();

            try
            {
                dr = Operations.GetDataReader(currentTemplate.ConnDef.SqlInfo.CurrentConnection, DbQueries.GetAllViews(currentTemplate.ConnDef.SqlInfo.ServerVersion));

                currentTemplate.DataDef.Views = ProcessInfo(dr, currentTemplate);
                foreach (Table view in currentTemplate.DataDef.Views)
                {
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

        static List<Table> ProcessInfo(SqlDataReader dr, SQLDumper.Templates.Template  tpl)
        {
            List<Table> tablesInfo = new List<Table>();
            Table ti = null;
            string tableName = string.Empty;
            string columnComparer = null;
            string columnCurrentValue = string.Empty;
            string columnCurrent = null;

            while (dr.Read())
            {
                try
                {
                    columnComparer = (string)dr["name"];
                    columnCurrent = (string)dr["name_column"];

                    if (columnComparer != tableName)
                    {
                        ti = new Table((long)Convert.ToInt32(dr["id"]), dr["owner"].ToString(), dr["name"].ToString(), tpl.ScriptOptDef.AlwaysInsertBrackets);

                        ti.AddColumn(columnCurrent, Convert.ToInt32(dr["colorder"]), dr["name_type"].ToString(), dr["CONSTRAINT_TYPE"].ToString(), Format.ToBoolean(dr["IsIdentity"]), Format.ToString(dr["collation"]));

                        tablesInfo.Add(ti);
                    }
                    //Agregando informacion de columnas para las tablas
                    else if (columnCurrent != columnCurrentValue)
                    {
                        ti.AddColumn(columnCurrent, Convert.ToInt32(dr["colorder"]), dr["name_type"].ToString(), dr["CONSTRAINT_TYPE"].ToString(), Format.ToBoolean(dr["IsIdentity"]), Format.ToString(dr["collation"]));
                    }
                    columnCurrentValue = columnCurrent;
                    tableName = columnComparer;
                }
                catch (Exception) //this should NOT happen, because column names are distincts
                { }
                Application.DoEvents();
            }
            return tablesInfo;
        }
    }
}
