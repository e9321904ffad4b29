using System;
using System.Collections.Generic;
using Bririvo.Database;
using Bririvo.Utilities;
using SQLDumper.Core.Structure;
using System.Data.SqlClient;
namespace SQLDumper.Core.Helpers
{
	public class DbHelper
	{
		public static string GetDBName(SqlConnection conn)
		{
			return Operations.GetScalar(conn, "SELECT DB_name()").ToString();
		}

        /// <summary>
        /// Return the collation for the given database
        /// </summary>
        public static string GetDatabaseCollation(SqlConnection conn, string databaseName)
        {
            // Single quotes are doubled so a name containing ' stays inside the string literal. A
            // null name becomes an empty string.
            var sql = string.Format("SELECT DATABASEPROPERTYEX('{0}', 'Collation') SQLCollation", (databaseName ?? string.Empty).Replace("'", "''"));
            return Operations.GetScalar(conn, sql).ToString();
        }

        /// <summary>
        /// Sort the tables using dependencies
        /// </summary>
        public static string SortTableSequence(List<Table> currentTables)
        {
            int i;
            var xmlItems = new XmlItemList();
            Table t = null;

            // Table IDs are sent as an <items> list in list order. The dependency order comes back
            // from DbQueries.GetOrderedTables as a string.
            for (i = 1; i <= currentTables.Count; i++) {
                t = currentTables[i - 1];
                xmlItems.AddItem(t.ID.ToString());
            }
            // Closes the <items> element. It must run before ToString.
            xmlItems.NoMoreItems();

            return DbQueries.GetOrderedTables(xmlItems.ToString());

        }
	}
}
