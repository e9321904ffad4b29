using System;
namespace SQLDumper.Core.Helpers
{
	/// <summary>
	/// Builds T-SQL text over the SQL Server catalog and the statements written into the scripts.
	/// Nothing here runs a query.
	/// </summary>
	public class DbQueries
	{
		/// <summary>
		/// One row per column of every user table, in owner, name and column order, with the
		/// column's type, PRIMARY KEY constraint, identity flag and collation. Only exactly 9 uses
		/// sys.objects and sys.schemas; every other version uses sysobjects and sysusers.
		/// </summary>
		public static string GetAllTables(int serverVersion)
		{
			return CatalogQuery(serverVersion, "U", "('dtproperties', 'sysdiagrams')", "u.name, ");
		}

		/// <summary>
		/// The same row shape as GetAllTables, for the views.
		/// </summary>
		public static string GetAllViews(int serverVersion)
		{
			return CatalogQuery(serverVersion, "V", "('syssegments', 'sysconstraints')", string.Empty);
		}

		private static string CatalogQuery(int serverVersion, string type, string excluded, string ownerOrder)
		{
			string objects = serverVersion == 9
				? "select 0 as order_id, o.object_id as 'id', o.name, u.name as 'owner', "
				: "select 0 as order_id, o.id, o.name, u.name as 'owner', ";
			string from = serverVersion == 9
				? " from sys.objects o INNER JOIN sys.schemas u on o.schema_id = u.schema_id INNER JOIN syscolumns sc ON o.object_id = sc.id "
				: " from sysobjects o INNER JOIN sysusers u on o.uid = u.uid INNER JOIN syscolumns sc ON o.id = sc.id ";
			string where = serverVersion == 9 ? "where o.type = '" : "where o.xtype = '";

			return objects +
				"st.name as 'name_type', sc.name as 'name_column', colorder, tc.CONSTRAINT_TYPE, " +
				"'isIdentity' = CASE WHEN sc.status = 128 THEN 1 ELSE 0 END, sc.collation " +
				from +
				"INNER JOIN systypes st ON sc.xtype = st.xtype AND sc.xusertype = st.xusertype " +
				"LEFT OUTER JOIN " +
				"INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE ccu ON sc.name = ccu.COLUMN_NAME AND OBJECT_NAME(sc.id) = ccu.TABLE_NAME " +
				"LEFT OUTER JOIN INFORMATION_SCHEMA.TABLE_CONSTRAINTS tc " +
				"ON tc.CONSTRAINT_NAME = ccu.CONSTRAINT_NAME AND tc.TABLE_NAME = ccu.TABLE_NAME " +
				where + type + "' and o.name not in " + excluded + " " +
				"ORDER BY order_id ASC, " + ownerOrder + "o.name ASC,sc.colorder";
		}

		/// <summary>
		/// A batch that returns one row per table id of the /items/item list (TableId, TableName),
		/// tables that others reference before the tables that reference them. The ids are read
		/// with OPENXML; a table's level is the length of its longest chain of references.
		/// </summary>
		public static string GetOrderedTables(string xmlIds)
		{
			// Single quotes are doubled so the XML stays one string literal inside the batch.
			return "SET NOCOUNT ON" + Environment.NewLine +
				"declare @xml_hndl int" + Environment.NewLine +
				"exec sp_xml_preparedocument @xml_hndl OUTPUT, '" + xmlIds.Replace("'", "''") + "'" + Environment.NewLine +
				"declare @tbl_selected TABLE(table_id int)" + Environment.NewLine +
				"Insert Into @tbl_selected Select IDToInsert From OPENXML(@xml_hndl, '/items/item', 1) With (IDToInsert int '@id')" + Environment.NewLine +
				"exec sp_xml_removedocument @xml_hndl" + Environment.NewLine +
				";WITH deps(id, lvl) AS (" + Environment.NewLine +
				"  SELECT table_id, 0 FROM @tbl_selected" + Environment.NewLine +
				"  UNION ALL" + Environment.NewLine +
				"  SELECT fk.fkeyid, d.lvl + 1 FROM deps d INNER JOIN sysforeignkeys fk ON fk.rkeyid = d.id AND fk.fkeyid <> fk.rkeyid" + Environment.NewLine +
				")" + Environment.NewLine +
				"SELECT s.table_id AS TableId, OBJECT_NAME(s.table_id) AS TableName FROM @tbl_selected s INNER JOIN deps d ON d.id = s.table_id" + Environment.NewLine +
				"GROUP BY s.table_id ORDER BY MAX(d.lvl) ASC, OBJECT_NAME(s.table_id) ASC";
		}

		public static string SetNoCountOn()
		{
			return "SET NOCOUNT ON" + Environment.NewLine + Bririvo.Database.Constants.RegisterSeparator;
		}

		public static string SetIdentityOn(string tableName)
		{
			return "SET IDENTITY_INSERT " + tableName + " ON" + Environment.NewLine + Bririvo.Database.Constants.RegisterSeparator;
		}

		public static string SetIdentityOff(string tableName)
		{
			return "SET IDENTITY_INSERT " + tableName + " OFF" + Environment.NewLine + Bririvo.Database.Constants.RegisterSeparator;
		}
	}
}
