/*
 * Builds text pieces for generated SQL scripts: identifiers in square brackets, a comment line
 * that starts each table's section, and a block-comment file header. The header combines localized
 * labels with the product title and version, the engine text from Version.ToString, the database
 * name, and optionally a creation time and a table name.
 */
using System;
using Bririvo.Utilities;
namespace SQLDumper.Engine
{
    public class Utility
    {
        /// <summary>
        /// Square brackets are SQL Server's identifier quoting, so a value rendered as Orders gives
        /// [Orders].
        /// </summary>
        internal static string Embrace(object strToEmbrace)
        {
            return "[" + Format.ToString(strToEmbrace) + "]";
        }
        /// <summary>
        /// The leading newline puts the -- comment on its own line after any earlier script text.
        /// </summary>
        internal static string TableHeader(string tableName) 
        {
            return Environment.NewLine
                + "-- `"
                + tableName
                + "`"
                + Environment.NewLine;
        }

        internal static string GetFileHeader(
            string databaseName,
            string tblName,
            bool setCreationDate,
            string productTitle,
            string productVersion)
        {
            // The label is padded to 16 characters to line up with the engine line, which
            // Version.ToString pads the same way.
            string script = "/*"
                    + Environment.NewLine
                    + "\tSQL Server Dumper"
                    + Environment.NewLine
                    + Environment.NewLine
                    + "\t"
                    + StringHelper.PadRight(SQLDumper.Resources.Language.Message_UserInterface, 16, " ")
                    + productTitle
                    + "  "
                    + productVersion
                    + Environment.NewLine
                    + "\t"
                    + Engine.Version.ToString()
                    + Environment.NewLine
                    + Environment.NewLine;

            // Leaving the time out lets repeated dumps of unchanged data produce the same header.
            if (setCreationDate)
            {
                script += "\t"
                       + SQLDumper.Resources.Language.Message_CreationDate
                       + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
                       + Environment.NewLine;

            }

            script += "\t"
                    + SQLDumper.Resources.Language.Message_Database
                    + "`"
                    + databaseName
                    + "` "
                    + Environment.NewLine;

            // A null or empty table name leaves the table line out.
            if (!string.IsNullOrEmpty(tblName))
                script += "\t" +
                    StringHelper.PadRight(SQLDumper.Resources.Language.Message_Table, 11, " ")
                       + "'"
                       + tblName
                       + "'"
                       + Environment.NewLine;

            script += "*/"
                + Environment.NewLine;

            return script;
        }
    }
}
