using System.Data;
using System.Data.SqlClient;
using System.Linq;
using Bririvo.Core;
using Bririvo.Core.Sql;
using Bririvo.Database;
using SQLDumper.Core.Dynamic;
using SQLDumper.Core.Structure;
using SQLDumper.Templates;
using Xunit;

namespace SQLDumper.Tests
{
    /// <summary>
    /// Connecting with SQL Server authentication through the project's own connection code, against
    /// the SQL Server stand-in with its sample database.
    /// </summary>
    [Collection("SqlServer")]
    public class ConnectionTests
    {
        private readonly SqlServerFixture server;

        public ConnectionTests(SqlServerFixture server)
        {
            this.server = server;
        }

        [Fact]
        public void ToServerOpensAndGetAllDatabasesListsSampleAndMaster()
        {
            SqlConnection conn = Connect.ToServer(Types.AuthenticationMethod.SQLServer, server.Server, server.Login, server.Password);
            Assert.Equal(ConnectionState.Open, conn.State);
            Assert.StartsWith("10.50", conn.ServerVersion);

            DataSet databases = Connect.GetAllDatabases();
            Assert.Equal(new[] { "master", "Sample" }, databases.Tables[0].Rows.Cast<DataRow>().Select(r => (string)r["dbname"]));
            Assert.Equal(ConnectionState.Open, conn.State);
            Assert.Equal("master", Operations.GetScalar(string.Empty, "SELECT DB_name()", CommandType.Text));
            Assert.Equal(ConnectionState.Open, conn.State);
            Connect.Disconnect();
        }

        [Fact]
        public void AWrongPasswordFailsWithTheLoginError()
        {
            SqlException e = Assert.Throws<SqlException>(() => Connect.ToServer(Types.AuthenticationMethod.SQLServer, server.Server, server.Login, "wrong"));
            Assert.Contains("Login failed for user 'sa'.", e.Message);
        }

        [Fact]
        public void AnUnknownDatabaseFailsWithItsOwnError()
        {
            SqlException e = Assert.Throws<SqlException>(() => Connect.ToDatabase(Types.AuthenticationMethod.SQLServer, server.Server, server.Login, server.Password, "NoSuchDb"));
            Assert.Equal(4060, e.Number);
            Assert.Contains("Cannot open database \"NoSuchDb\" requested by the login.", e.Message);
        }

        [Fact]
        public void AStatementTheServerCannotRunThrowsAndTheConnectionGoesOn()
        {
            SqlConnection conn = Connect.ToDatabase(Types.AuthenticationMethod.SQLServer, server.Server, server.Login, server.Password, "Sample");
            Assert.Throws<SqlException>(() => Operations.GetDataSet(conn, "DECLARE @n int SET @n = 1 SELECT @n"));
            Assert.Equal("Sample", Operations.GetScalar(conn, "SELECT DB_name()"));
            Connect.Disconnect();
        }

        [Fact]
        public void FillTablesViewsTabReadsTheCatalogAsTheSeedDeclaresIt()
        {
            var template = new Template();
            template.ConnDef.SqlInfo = new SqlServerInfo(Connect.ToDatabase(Types.AuthenticationMethod.SQLServer, server.Server, server.Login, server.Password, "Sample"), "Sample");
            Loading.FillTablesViewsTab(template);

            Assert.Equal(new[] { "dbo.Customers", "dbo.Employees", "dbo.Order Lines", "dbo.Orders" }, template.DataDef.Tables.Select(t => t.BigName.Replace("[", "").Replace("]", "")));
            Table customers = template.DataDef.Tables[0];
            Assert.True(customers.IsIdentity);
            Assert.Equal(
                new[] { "1 CustomerId Int PrimaryKey True ", "2 Code String None False SQL_Latin1_General_CP1_CI_AS", "3 Name StringUnicode None False SQL_Latin1_General_CP1_CI_AS", "4 Email String None False SQL_Latin1_General_CP1_CI_AS", "5 Balance Int None False ", "6 Active Boolean None False ", "7 Created DateTime None False " },
                customers.Columns.Select(c => c.OrderId + " " + c.Name + " " + c.Type + " " + c.ConstraintType + " " + c.IsIdentity + " " + c.Collation));
            Assert.Equal("dbo.CustomerOrders", template.DataDef.Views.Single().BigName);
            Connect.Disconnect();
        }
    }
}
