using System;
using SQLDumper.Core.Commons;
namespace SQLDumper.Core.Structure
{
	/// <summary>
	/// A custom query of the user: the rows of TSqlStatement are dumped as INSERTs into TableName.
	/// </summary>
	public class TSqlQuery
	{
		private string tableName;

		public TSqlQuery(string tableName, string tSqlStatement, bool useBrackets)
		{
			UseBrackets = useBrackets;
			TableName = tableName;
			TSqlStatement = tSqlStatement;
		}

		public bool UseBrackets { get; private set; }

		public string TableName {
			get { return tableName; }
			set { tableName = Filter.SetBrackets(value, UseBrackets); }
		}

		public string TSqlStatement { get; set; }

		public long NumberOfRowsToDump { get; set; }
	}
}
