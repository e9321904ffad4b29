/*
 * Finds a Table in a list by owner-qualified BigName or by ID, and maps an encoding option to a
 * System.Text.Encoding. Both lookups return a new empty Table, not null, when nothing matches or
 * the scan throws.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Bririvo.Core;
using Bririvo.Utilities;
using SQLDumper.Core.Structure;

namespace SQLDumper.Core.Commons
{
    public class Find
    {
        /// <summary>
        /// The comparison is exact, so tableName must be in the same bracketed form that the Table
        /// setters produced, such as "[dbo].[Users]" when UseBrackets is true. A null list throws
        /// inside the try and yields the empty Table.
        /// </summary>
        public static Table Table(List<Table> tables, string tableName)
        {
            Table t = null;
            try {
                for (int i = 0; i < tables.Count; i++) {
                    t = tables[i];
                    if (t.BigName == tableName) {
                        return t;
                    }
                }
            } catch {
            }
            return new Table();
        }

        /// <summary>
        /// Matches by numeric ID and returns the first match when IDs repeat.
        /// </summary>
        public static Table Table(List<Table> tables, long tableId)
        {
            int i = 0;
            Table t = null;

            try {
                for (i = 1; i <= tables.Count; i++) {
                    t = tables[i - 1];
                    if (t.ID.Equals(tableId)) {
                        return t;
                    }
                }
            } catch {
            }
            return new Table();
        }

        /// <summary>
        /// Gets the current encoding
        /// </summary>
        /// <param name="predefinedEncoding">The selected predefined encoding</param>
        /// <param name="customEncoding">The encoding name used when Other is selected</param>
        public static Encoding CurrentEncoding(Bririvo.Core.Types.EncodingTypes predefinedEncoding, string customEncoding)
        {
            // Encoding.Default is used for any option not listed and for Other with a null or
            // empty name.
            Encoding encod = Encoding.Default;
            switch (predefinedEncoding) {
                case Bririvo.Core.Types.EncodingTypes.ASCII:
                    encod = Encoding.ASCII;
                    break;
                case Bririvo.Core.Types.EncodingTypes.Unicode:
                    encod = Encoding.Unicode;
                    break;
                case Bririvo.Core.Types.EncodingTypes.UTF8:
                    encod = Encoding.UTF8;
                    break;
                case Bririvo.Core.Types.EncodingTypes.Other:
                    if (!string.IsNullOrEmpty(customEncoding)) {
                        // GetEncoding throws on an unknown name, and nothing here catches it.
                        encod = Encoding.GetEncoding(customEncoding);
                    }
                    break;
            }

            return encod;
        }


    }
}
