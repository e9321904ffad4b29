using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using Bririvo.Database;
using SQLDumper.Core.Structure;
using SQLDumper.Templates;
using static SQLDumper.Core.Types;
using CoreCommonsFilter = SQLDumper.Core.Commons.Filter;

namespace SQLDumper.Engine
{
    /// <summary>
    /// The accelerator lets the server build each row's VALUES list itself, so the dump reads one
    /// text column per row instead of formatting every column in Generator.ProcessLine.
    /// </summary>
    public class Accelerator
    {
        /// <summary>
        /// Server types whose text built on the server equals what ProcessLine writes. float, real
        /// and money are left out: the server writes them with other digits than .NET does.
        /// </summary>
        private static readonly string[] ServerTextTypes = { "int", "bigint", "smallint", "tinyint", "decimal", "numeric", "bit", "char", "varchar", "nchar", "nvarchar" };

        /// <summary>
        /// True when the template turns the accelerator on, the rows are plain inserts and every
        /// checked column has one of the types above (read from the server's catalog).
        /// </summary>
        public static bool CanUseAccelerator(Template currentTemplate, Table ti)
        {
            if (!currentTemplate.ConfigDef.EnableAcceleratorVersion
                || currentTemplate.ScriptOptDef.ExecutingBehaviour != ScriptingOptionsDef.ScriptingBehaviour.AddAllRecords)
            {
                return false;
            }

            Dictionary<string, string> types = GetColumnTypes(currentTemplate.ConnDef.SqlInfo.CurrentConnection, ti.ID);
            bool anyChecked = false;
            foreach (Column column in ti.Columns)
            {
                if (!column.Checked)
                {
                    continue;
                }

                string type;
                if (!types.TryGetValue(CoreCommonsFilter.UnsetBrackets(column.Name), out type) || Array.IndexOf(ServerTextTypes, type) < 0)
                {
                    return false;
                }

                anyChecked = true;
            }

            return anyChecked;
        }

        /// <summary>
        /// The server expression that writes one column as ProcessLine would, NULL included.
        /// </summary>
        internal static string ValueExpression(Column column, string serverName)
        {
            switch (column.Type)
            {
                case SQL.String:
                    return "ISNULL('''' + REPLACE(" + serverName + ", '''', '''''') + '''', 'NULL')";
                case SQL.StringUnicode:
                    return "ISNULL('N''' + REPLACE(" + serverName + ", '''', '''''') + '''', 'NULL')";
                default:
                    return "ISNULL(CONVERT(varchar(max), " + serverName + "), 'NULL')";
            }
        }

        private static Dictionary<string, string> GetColumnTypes(SqlConnection conn, long tableId)
        {
            Dictionary<string, string> types = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            Parameters parameters = new Parameters();
            parameters.AddWithValue("@id", Convert.ToInt32(tableId));

            using (SqlDataReader dr = Operations.GetDataReader(
                conn,
                "SELECT sc.name, st.name AS name_type FROM syscolumns sc INNER JOIN systypes st ON sc.xtype = st.xtype AND sc.xusertype = st.xusertype WHERE sc.id = @id",
                parameters,
                CommandType.Text))
            {
                while (dr.Read())
                {
                    types[dr.GetString(0)] = dr.GetString(1);
                }
            }

            parameters.Dispose();
            return types;
        }
    }
}
