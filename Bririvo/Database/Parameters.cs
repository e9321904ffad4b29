/*
 * Collects SqlParameter objects in the collection of a private SqlCommand that is never executed,
 * so callers can build input and output parameters and read AllParameters.
 */
namespace Bririvo.Database
{
    using System;
    using System.Data;
    using System.Data.SqlClient;

    public sealed class Parameters : IDisposable
    {
        private SqlCommand cmd;

        public Parameters()
        {
            this.cmd = new SqlCommand();
        }

        /// <summary>
        /// Parameters which is part of the command (the stored procedure)
        /// </summary>
        public SqlParameterCollection AllParameters
        {
            get 
            { 
                return this.cmd.Parameters; 
            }
        }

        public SqlParameter AddWithValue(string parameterName, object value)
        {
            return this.cmd.Parameters.AddWithValue(parameterName, value);
        }

        public SqlParameter AddOutputDirection(string parameterName)
        {
            // Defaults to an Int output with no size set.
            return this.AddOutputDirection(parameterName, SqlDbType.Int, 0);
        }

        public SqlParameter AddOutputDirection(string parameterName, SqlDbType type, int size)
        {
            SqlParameter paramOut = new SqlParameter();

            paramOut.ParameterName = parameterName;
            paramOut.Direction = ParameterDirection.Output;
            paramOut.SqlDbType = type;

            // A size of zero or less leaves Size at its default.
            if (size > 0)
            {
                paramOut.Size = size;
            }

            // Default return value 
            paramOut.Value = 0;

            this.cmd.Parameters.Add(paramOut);

            // Returns the entry found by name rather than paramOut itself.
            return this.cmd.Parameters[parameterName];
        }

        /// <summary>
        /// A SqlParameter can belong to only one collection at a time, so these must be removed
        /// from AllParameters before joining another command.
        /// </summary>
        public void Dispose()
        {
            this.cmd.Dispose();
        }
    }
}
