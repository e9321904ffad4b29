/*
 * Groups the enums shared across the library: constraint kinds, sort direction, the SQL data
 * categories set by Translator.ConvertType, file size units, and table versus view. No values are
 * assigned explicitly, so members number from zero in declaration order, and reordering them
 * changes their integer values.
 */
using System;
namespace SQLDumper.Core
{
	public class Types
	{
		public Types()
		{
		}

		public enum ColumnConstraintType
		{
			PrimaryKey,
			ForeignKey,
			Check,
			Unique,
			None,
		}

		public enum OrderByDirection
		{
			Ascending,
			Descending,
		}

		public enum SQL
		{
			Int,
			String,
			StringUnicode,
			Date,
			DateTime,
            DateTimeOffset,
			Time,
			Binary,
			Boolean,
			GUID,
			Text,
			TextUnicode,
			Geography,
			Geometry,
			HierarchyId
		}

		public enum SizeType
		{
			MegaBytes,
			KiloBytes,
			GigaBytes,
			TeraBytes,
			Bytes,
		}

		public enum TableType
		{
			Table,
			View,
		}
	}
}
