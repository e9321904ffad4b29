/*
 * Static helpers that run SQL Server commands and return a scalar, a data reader, a data set or a
 * non-query result, with one open connection shared across calls. Each overload chain ends in a
 * method that takes an SqlConnection. The connection-string versions first get that connection
 * from OpenConnection, which returns the shared activeConnection when it is open and the string
 * matches or is empty, and otherwise opens a new connection and makes it the shared one. A
 * connection string must therefore be passed once before the overloads without one can work.
 * Transactions from GetTransaction are passed back into ExecuteNonQuery so that their commands
 * join them.
 */
using System;
using System.Data;
using System.Threading;
using System.Data.SqlClient;

namespace Bririvo.Database
{
    /// <summary>
    /// The private constructor leaves only the static members usable, and activeConnection is
    /// static, so every caller uses the same shared connection.
    /// </summary>
    public sealed class Operations
    {
        /// <summary>
        /// Time limit in seconds, applied to every SqlCommand built in this class.
        /// </summary>
        private const int MaximumCommandTimeout = 300;
        /// <summary>
        /// Set by OpenConnection to each connection it opens; null before the first open and after
        /// DisconnectActiveConnection.
        /// </summary>
        private static SqlConnection activeConnection = null;

        private Operations() { }

        /// <summary>
        /// Disposes and clears the shared connection, so the next OpenConnection call with a
        /// non-empty string opens a new one; with nothing open it only assigns null.
        /// </summary>
        public static void DisconnectActiveConnection()
        {
            if (activeConnection != null)
            {
                activeConnection.Dispose();
            }

            activeConnection = null;
        }

        /// <summary>
        /// Example: if the shared connection is open for string A, passing A, an empty string or
        /// null returns it, while passing B opens a connection for B and stores it as shared. If
        /// the shared connection is null or not open, an empty or null string throws, because there
        /// is nothing to reuse and nothing to open.
        /// </summary>
        public static SqlConnection OpenConnection(string connectionString)
        {
            if (activeConnection != null)
            {
                if (activeConnection.State == ConnectionState.Open)
                {
                    if (activeConnection.ConnectionString.Equals(connectionString) || string.IsNullOrEmpty(connectionString))
                    {
                        return activeConnection;
                    }
                }
            }

            SqlConnection newConnection = null;
            if (!string.IsNullOrEmpty(connectionString))
            {
                newConnection = new SqlConnection(connectionString);
                newConnection.Open();
            }
            else
            {
                throw new InvalidOperationException("CONNECTION_STRING_NOT_DEFINED");
            }
            activeConnection = newConnection;
            return newConnection;
        }

        public static SqlConnection GetConnection()
        {
            return GetConnection(string.Empty);
        }

        public static SqlConnection GetConnection(string connectionString)
        {
            return GetConnection(connectionString, true);
        }

        /// <summary>
        /// With openConnection false the connection is built but neither opened nor stored as the
        /// shared one, so the caller owns it and must open and dispose it.
        /// </summary>
        public static SqlConnection GetConnection(string connectionString, bool openConnection)
        {
            SqlConnection conn = null;
            if (openConnection)
            {
                conn = OpenConnection(connectionString);
            }
            else
            {
                conn = new SqlConnection(connectionString);
            }
            return conn;
        }

        /// <summary>
        /// The transaction's connection comes from OpenConnection, so it may be the shared one.
        /// Commit or roll back through the returned object, and pass it to the ExecuteNonQuery
        /// overloads that take a SqlTransaction.
        /// </summary>
        public static SqlTransaction GetTransaction(string connectionString)
        {
            SqlConnection conn = null;
            SqlTransaction trans = null;

            if (!string.IsNullOrEmpty(connectionString))
            {
                conn = OpenConnection(connectionString);
                trans = conn.BeginTransaction();
            }
            else
            {
                throw new InvalidOperationException("CONNECTION_STRING_NOT_DEFINED");
            }

            return trans;
        }

        /// <summary>
        /// In each family, overloads given an SqlConnection default to CommandType.Text, while
        /// those given a connection string, or no connection at all, default to StoredProcedure.
        /// </summary>
        public static object GetScalar(SqlConnection conn, string sqlStatement)
        {
            return GetScalar(conn, sqlStatement, null, CommandType.Text);
        }

        /// <summary>
        /// Passes an empty connection string, so this works only while a shared connection is
        /// already open.
        /// </summary>
        public static object GetScalar(string sqlStatement)
        {
            return GetScalar(string.Empty, sqlStatement, null, CommandType.StoredProcedure);
        }

        public static object GetScalar(string connectionString, string sqlStatement)
        {
            return GetScalar(connectionString, sqlStatement, null, CommandType.StoredProcedure);
        }

        public static object GetScalar(string connectionString, string sqlStatement, CommandType type)
        {
            return GetScalar(connectionString, sqlStatement, null, type);
        }

        public static object GetScalar(string connectionString, string sqlStatement, Parameters parameterCol)
        {
            return GetScalar(connectionString, sqlStatement, parameterCol, CommandType.StoredProcedure);
        }

        /// <summary>
        /// The shared connection that OpenConnection hands back stays open for the next call; only
        /// another connection is disposed here.
        /// </summary>
        public static object GetScalar(string connectionString, string sqlStatement, Parameters parameterCol, CommandType type)
        {
            SqlConnection conn = GetConnection(connectionString);
            object result = GetScalar(conn, sqlStatement, parameterCol, type);
            if (conn != activeConnection)
            {
                conn.Dispose();
            }
            return result;
        }

        /// <summary>
        /// Parameters are copied by name and value only, with their Direction, SqlDbType and Size
        /// ignored, so output values are not read back here. A null collection is replaced by an
        /// empty one so that the loop and the later Dispose call run unchanged.
        /// </summary>
        public static object GetScalar(SqlConnection conn, string sqlStatement, Parameters parameterCol, CommandType type)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = conn;
            cmd.CommandType = type;
            cmd.CommandText = sqlStatement;
            cmd.CommandTimeout = MaximumCommandTimeout;

            if (parameterCol == null)
            {
                parameterCol = new Parameters();
            }

            for (int i = 0; i < parameterCol.AllParameters.Count; i++)
            {
                cmd.Parameters.AddWithValue(parameterCol.AllParameters[i].ParameterName, parameterCol.AllParameters[i].Value);
            }

            object result = cmd.ExecuteScalar();
            // The caller's Parameters object is disposed once the scalar has been read, so it
            // should not be reused after this call; the connection stays open for its owner.
            parameterCol.Dispose();
            cmd.Dispose();

            return result;
        }

        public static SqlDataReader GetDataReader(SqlConnection conn, string sqlStatement)
        {
            return GetDataReader(conn, sqlStatement, null, CommandType.Text);
        }

        /// <summary>
        /// Empty connection string: relies on a shared connection that is already open.
        /// </summary>
        public static SqlDataReader GetDataReader(string sqlStatement)
        {
            return GetDataReader(string.Empty, sqlStatement, null, CommandType.StoredProcedure);
        }

        public static SqlDataReader GetDataReader(string connectionString, string sqlStatement)
        {
            return GetDataReader(connectionString, sqlStatement, null, CommandType.StoredProcedure);
        }

        public static SqlDataReader GetDataReader(string connectionString, string sqlStatement, CommandType type)
        {
            return GetDataReader(connectionString, sqlStatement, null, type);
        }

        public static SqlDataReader GetDataReader(string connectionString, string sqlStatement, Parameters parameterCol)
        {
            return GetDataReader(connectionString, sqlStatement, parameterCol, CommandType.StoredProcedure);
        }

        /// <summary>
        /// The connection is left open because the returned reader still reads from it. The caller
        /// must close the reader, and unless the connection string enables MARS, no other command
        /// can run on that shared connection until then.
        /// </summary>
        public static SqlDataReader GetDataReader(string connectionString, string sqlStatement, Parameters parameterCol, CommandType type)
        {
            SqlConnection conn = GetConnection(connectionString);
            return GetDataReader(conn, sqlStatement, parameterCol, type);
        }

        /// <summary>
        /// Neither the command nor the Parameters collection is disposed here, unlike in the scalar
        /// and data-set helpers.
        /// </summary>
        public static SqlDataReader GetDataReader(SqlConnection conn, string sqlStatement, Parameters parameterCol, CommandType type)
        {
            SqlCommand cmd = new SqlCommand();
            cmd.Connection = conn;
            cmd.CommandType = type;
            cmd.CommandText = sqlStatement;
            cmd.CommandTimeout = MaximumCommandTimeout;

            if (parameterCol == null)
            {
                parameterCol = new Parameters();
            }

            for (int i = 0; i < parameterCol.AllParameters.Count; i++)
            {
                cmd.Parameters.AddWithValue(parameterCol.AllParameters[i].ParameterName, parameterCol.AllParameters[i].Value);
            }

            SqlDataReader result = cmd.ExecuteReader();

            return result;
        }

        public static DataSet GetDataSet(SqlConnection conn, string sqlStatement)
        {
            return GetDataSet(conn, sqlStatement, null, CommandType.Text);
        }

        /// <summary>
        /// Empty connection string: relies on a shared connection that is already open.
        /// </summary>
        public static DataSet GetDataSet(string sqlStatement)
        {
            return GetDataSet(string.Empty, sqlStatement, null, CommandType.StoredProcedure);
        }

        public static DataSet GetDataSet(string sqlStatement, CommandType type)
        {
            return GetDataSet(string.Empty, sqlStatement, null, type);
        }

        public static DataSet GetDataSet(string connectionString, string sqlStatement)
        {
            return GetDataSet(connectionString, sqlStatement, null, CommandType.StoredProcedure);
        }

        public static DataSet GetDataSet(string connectionString, string sqlStatement, CommandType type)
        {
            return GetDataSet(connectionString, sqlStatement, null, type);
        }

        public static DataSet GetDataSet(string connectionString, string sqlStatement, Parameters parameterCol)
        {
            return GetDataSet(connectionString, sqlStatement, parameterCol, CommandType.StoredProcedure);
        }

        public static DataSet GetDataSet(string connectionString, string sqlStatement, Parameters parameterCol, CommandType type)
        {
            SqlConnection conn = GetConnection(connectionString);
            DataSet ds = GetDataSet(conn, sqlStatement, parameterCol, type);
            if (conn != activeConnection)
            {
                conn.Dispose();
            }
            return ds;
        }

        public static DataSet GetDataSet(SqlConnection conn, string sqlStatement, Parameters parameterCol, CommandType type)
        {
            // The culture-sensitive string comparisons in the DataSet's tables, used when sorting
            // and filtering, follow the calling thread's current culture.
            DataSet ds = new DataSet();
            ds.Locale = Thread.CurrentThread.CurrentCulture;

            SqlCommand cmd = new SqlCommand();
            cmd.Connection = conn;
            cmd.CommandType = type;
            cmd.CommandText = sqlStatement;
            cmd.CommandTimeout = MaximumCommandTimeout;

            if (parameterCol == null)
            {
                parameterCol = new Parameters();
            }

            for (int i = 0; i < parameterCol.AllParameters.Count; i++)
            {
                cmd.Parameters.AddWithValue(parameterCol.AllParameters[i].ParameterName, parameterCol.AllParameters[i].Value);
            }

            SqlDataAdapter da = new SqlDataAdapter(cmd);
            // Fill adds one table per result set and leaves an open connection open. A closed
            // connection passed to this overload is opened and closed again by Fill itself.
            da.Fill(ds);
            
            parameterCol.Dispose();
            da.Dispose();
            cmd.Dispose();

            return ds;
        }

        public static int ExecuteNonQuery(string connectionString, string sqlStatement)
        {
            return ExecuteNonQuery(connectionString, sqlStatement, null, CommandType.StoredProcedure);
        }

        public static int ExecuteNonQuery(string connectionString, string sqlStatement, CommandType type)
        {
            return ExecuteNonQuery(connectionString, sqlStatement, null, type);
        }

        public static int ExecuteNonQuery(string connectionString, string sqlStatement, Parameters parameterCol)
        {
            return ExecuteNonQuery(connectionString, sqlStatement, parameterCol, CommandType.StoredProcedure);
        }

        public static int ExecuteNonQuery(string connectionString, string sqlStatement, Parameters parameterCol, CommandType type)
        {
            return ExecuteNonQuery(connectionString, sqlStatement, parameterCol, type, null);
        }

        public static int ExecuteNonQuery(string connectionString, string sqlStatement, SqlTransaction sqlTrans)
        {
            return ExecuteNonQuery(connectionString, sqlStatement, null, CommandType.StoredProcedure, sqlTrans);
        }

        public static int ExecuteNonQuery(string connectionString, string sqlStatement, CommandType type, SqlTransaction sqlTrans)
        {
            return ExecuteNonQuery(connectionString, sqlStatement, null, type, sqlTrans);
        }

        public static int ExecuteNonQuery(string connectionString, string sqlStatement, Parameters parameterCol, SqlTransaction sqlTrans)
        {
            return ExecuteNonQuery(connectionString, sqlStatement, parameterCol, CommandType.StoredProcedure, sqlTrans);
        }

        /// <summary>
        /// With a transaction, the connection string is ignored and the command runs on the
        /// transaction's connection and inside it. Without one, the connection comes from
        /// OpenConnection, with the same reuse rule as the other helpers.
        /// </summary>
        public static int ExecuteNonQuery(string connectionString, string sqlStatement, Parameters parameterCol, CommandType type, SqlTransaction sqlTrans)
        {
            bool hasOutProperties = false;
            bool transaction = false;

            SqlConnection conn = null;
            SqlCommand cmd = new SqlCommand();

            if (sqlTrans == null)
            {
                conn = GetConnection(connectionString);
            }
            else
            {
                conn = sqlTrans.Connection;
                cmd.Transaction = sqlTrans;
                transaction = true;
            }

            cmd.Connection = conn;
            cmd.CommandType = type;
            cmd.CommandText = sqlStatement;
            cmd.CommandTimeout = MaximumCommandTimeout;

            if (parameterCol == null)
            {
                parameterCol = new Parameters();
            }

            for (int i = 0; i < parameterCol.AllParameters.Count; i++)
            {
                cmd.Parameters.AddWithValue(parameterCol.AllParameters[i].ParameterName, parameterCol.AllParameters[i].Value);
                // Parameters that are not input-only also get their Direction and SqlDbType. Size
                // is applied only when it is positive, so a zero keeps the size that AddWithValue
                // inferred from the value. For example, an Output @NewId of SqlDbType.Int with
                // Size 0 keeps the inferred size.
                if (parameterCol.AllParameters[i].Direction != ParameterDirection.Input)
                {
                    cmd.Parameters[parameterCol.AllParameters[i].ParameterName].Direction = parameterCol.AllParameters[i].Direction;
                    cmd.Parameters[parameterCol.AllParameters[i].ParameterName].SqlDbType = parameterCol.AllParameters[i].SqlDbType;
                    if (parameterCol.AllParameters[i].Size > 0)
                    {
                        cmd.Parameters[parameterCol.AllParameters[i].ParameterName].Size = parameterCol.AllParameters[i].Size;
                    }
                    hasOutProperties = true;
                }
            }

            // For INSERT, UPDATE and DELETE statements this is the number of rows affected; other
            // statements give -1.
            int result =  cmd.ExecuteNonQuery();
            if (hasOutProperties)
            {
                // Output, InputOutput and ReturnValue values are written back by name into the
                // caller's collection. For example, @NewId holds the new key after the insert, so
                // the caller reads results from the same Parameters object it passed in.
                for (int i = 0; i < cmd.Parameters.Count; i++)
                {
                    if (cmd.Parameters[i].Direction != ParameterDirection.Input)
                    {
                        parameterCol.AllParameters[cmd.Parameters[i].ParameterName].Value = cmd.Parameters[i].Value;
                        hasOutProperties = true;
                    }
                }
            }

            // Only connections opened here, other than the shared one, are disposed; the
            // transaction's connection must stay open until commit or rollback.
            if (!transaction)
            {
                cmd.Dispose();
                if (conn != activeConnection)
                {
                    conn.Dispose();
                }
            }

            // The collection is disposed only when nothing was written back into it, which keeps
            // output values readable by the caller.
            if (!hasOutProperties)
            {
                parameterCol.Dispose();
            }

            return result;
        }
    }
}
