/*
 * Builds SQL Server connection strings from the chosen authentication method, opens connections
 * through Operations either to the server alone or to a named database, and lists the databases
 * the current connection can see. ToServer passes an empty database name so no initial catalog is
 * set, while ToDatabase requires one.
 */
namespace Bririvo.Core.Sql
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Globalization;

    using Bririvo.Database;

    public class Connect
    {
        public static string BuildConnectionString(Types.AuthenticationMethod authMethod, string serverName, string logOn, string password, string databaseName)
        {
            SqlConnectionStringBuilder builder = new SqlConnectionStringBuilder();
            builder.DataSource = serverName;
            // Keeps the password out of the connection string a connection exposes after it opens.
            builder.PersistSecurityInfo = false;
            switch (authMethod)
            {
                case Types.AuthenticationMethod.SQLServer:
                    builder.UserID = logOn;
                    builder.Password = password;
                    break;
                case Types.AuthenticationMethod.Windows:
                    // Windows authentication ignores logOn and password.
                    builder.IntegratedSecurity = true;
                    break;
                default:
                    throw new InvalidOperationException("A FAZER");
            }

            // An empty name leaves InitialCatalog unset, so the login's default database applies.
            if (!string.IsNullOrEmpty(databaseName))
            {
                builder.InitialCatalog = databaseName;
            }

            return builder.ConnectionString;
        }

        public static SqlConnection ToServer(Types.AuthenticationMethod authMethod, string serverName, string logOn, string password)
        {
            string connectionString = Connect.BuildConnectionString(authMethod, serverName, logOn, password, string.Empty);

            return Operations.GetConnection(connectionString);
        }

        public static SqlConnection ToDatabase(Types.AuthenticationMethod authMethod, string serverName, string logOn, string password, string databaseName)
        {
            if (string.IsNullOrEmpty(databaseName))
            {
                throw new InvalidOperationException("A FAZER");
            }

            string connectionString = Connect.BuildConnectionString(authMethod, serverName, logOn, password, databaseName);

            return Operations.GetConnection(connectionString);
        }

        public static void Disconnect()
        {
            Operations.DisconnectActiveConnection();
        }

        public static DataSet GetAllDatabases()
        {
            string storedProcedure = "dbo.sp_MShasdbaccess";

            // nome dos campos no sql server
            string databasesQuery = "SELECT dtb.name AS [dbname] FROM master.dbo.sysdatabases AS dtb ORDER BY [dbname] ASC";

            DataSet ds = null;

            // Any exception from the first query is swallowed and the fallback runs; if the
            // fallback also fails, its exception reaches the caller.
            try
            {
                // Runs the stored procedure name as a text command.
                ds = Operations.GetDataSet(storedProcedure, CommandType.Text);
            }
            catch
            {
                // Ao usar a seleção de todos as bases de dados possíveis
                // user tem que ter privilegios de administração no db
                ds = Operations.GetDataSet(databasesQuery, CommandType.Text);
            }

            // Returns whichever result set succeeded; the fallback's single column is named dbname
            // and sorted ascending.
            return ds;
        }
    }
}
