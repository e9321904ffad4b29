/*
 * Holds the text and flags that describe one generated SQL statement: the query, update and insert
 * statement texts, a warning message, and whether a primary key exists and identity values are
 * inserted.
 */
namespace SQLDumper.Engine.Entities
{
    public class ConstructSqlQueryInfo
    {
        #region Constructor
        /// <summary>
        /// Every string starts empty rather than null, identity insertion starts on and the primary
        /// key flag starts off.
        /// </summary>
        public ConstructSqlQueryInfo()
        {
            SqlQuery = string.Empty;

            HasPrimaryKey = false;
            InsertIdentityOnStatement = true;

            UpdateStatement = string.Empty;
            InsertIntoStatement = string.Empty;

            WarningMessage = string.Empty;
        }
        #endregion

        #region public Properties
        public string SqlQuery { get; set; }

        public bool InsertIdentityOnStatement { get; set; }

        public bool HasPrimaryKey { get; set; }

        public string UpdateStatement { get; set; }

        public string InsertIntoStatement { get; set; }

        public string WarningMessage { get; set; }
        #endregion
    }
}
