using System;
using System.Data.SqlClient;
namespace SQLDumper.Core.Dynamic
{
	/// <summary>
	/// The open connection of a template and what the catalog queries need to know of its server.
	/// </summary>
	public class SqlServerInfo
	{
		public SqlServerInfo()
		{
		}

		public SqlServerInfo(SqlConnection connection, string database)
		{
			CurrentConnection = connection;
			Database = database;
		}

		public SqlConnection CurrentConnection { get; set; }

		public string Database { get; set; }

		/// <summary>
		/// The major version of the server, for example 10 for "10.50.1600"; 0 without a connection.
		/// </summary>
		public int ServerVersion {
			get {
				if (CurrentConnection == null) {
					return 0;
				}
				return Convert.ToInt32(CurrentConnection.ServerVersion.Split('.')[0]);
			}
		}
	}
}
