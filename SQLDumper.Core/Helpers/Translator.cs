/*
 * Converts SQL Server text values to and from this library's enums. It maps sort direction to and
 * from "DESC", metadata constraint strings to ColumnConstraintType, and data type names to the
 * broad Types.SQL categories that Column stores.
 */
using System;
using Bririvo.Core;
using Bririvo.Utilities;
namespace SQLDumper.Core.Helpers
{
	public class Translator
	{
		public static string OrderByDirectionToString(Types.OrderByDirection orderBy)
		{
			var dir = string.Empty;
			// Ascending yields an empty string instead of "ASC". An ORDER BY column with no
			// direction sorts ascending in SQL.
			if (orderBy == Types.OrderByDirection.Descending) {
				dir = "DESC";
			}
			return dir;
		}

		public static Types.OrderByDirection StringToOrderByDirection(string value)
		{
			var dir = Types.OrderByDirection.Ascending;
			// The match is exact and case-sensitive, so "desc" or any other text gives Ascending.
			// A null value throws.
			if (value.Equals("DESC")) dir = Types.OrderByDirection.Descending;
			return dir;
		}

		protected internal static Types.ColumnConstraintType ConvertConstraintType(string constraintType)
		{
			// Any unrecognised or null string maps to None.
			switch (constraintType) {
				case "PRIMARY KEY":
					return Types.ColumnConstraintType.PrimaryKey;
				case "FOREIGN KEY":
					return Types.ColumnConstraintType.ForeignKey;
				case "UNIQUE":
					return Types.ColumnConstraintType.Unique;
				case "CHECK":
					return Types.ColumnConstraintType.Check;
				default:
					return Types.ColumnConstraintType.None;
			}
		}

		protected internal static Types.SQL ConvertType(string type)
		{
			// String is the fallback for any type name not listed, such as varchar, char or null.
			// Matching is case-sensitive, so "INT" also ends up as String.
			Types.SQL sqlType = Types.SQL.String;
			switch (type) {
				case "int":
				case "bigint":
				case "tinyint":
				case "smallint":
				case "decimal":
				case "float":
				case "money":
				case "smallmoney":
				case "numeric":
				case "real":
					// Every numeric type, including decimal, float and money, shares the Int
					// category.
					sqlType = Types.SQL.Int;
					break;
				case "nchar":
				case "nvarchar":
					sqlType = Types.SQL.StringUnicode;
					break;
				case "bit":
					sqlType = Types.SQL.Boolean;
					break;
				case "binary":
				case "image":
				case "varbinary":
				// timestamp is treated as binary data.
				case "timestamp":
					sqlType = Types.SQL.Binary;
					break;
				case "datetime":
				case "datetime2":
				case "smalldatetime":
					sqlType = Types.SQL.DateTime;
					break;
				case "date":
					sqlType = Types.SQL.Date;
					break;
				case "datetimeoffset":
					sqlType = Types.SQL.DateTimeOffset;
					break;
				case "time":
					sqlType = Types.SQL.Time;
					break;
				case "uniqueidentifier":
					sqlType = Types.SQL.GUID;
					break;
				case "ntext":
					sqlType = Types.SQL.TextUnicode;
					break;
				case "text":
				// xml shares the Text category with text.
				case "xml":
					sqlType = Types.SQL.Text;
					break;
				case "geography":
					sqlType = Types.SQL.Geography;
					break;
				case "geometry":
					sqlType = Types.SQL.Geometry;
					break;
				case "hierarchyid":
					sqlType = Types.SQL.HierarchyId;
					break;
			}
			return sqlType;
		}
	}
}
