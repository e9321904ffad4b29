/*
 * Holds one column's metadata and its dump settings. The name is bracketed through
 * Filter.SetBrackets, and the type and constraint strings are translated to enums by Translator.
 * It also holds the identity flag, selection, filter text, sort settings and collation.
 */
using System;
using Bririvo.Core;
using Bririvo.Utilities;
using SQLDumper.Core.Helpers;
using SQLDumper.Core.Commons;

namespace SQLDumper.Core.Structure
{
    public class Column
    {
        private string name;
        private string whereClause;

        public Column(long orderID, string name, string type, string constraintType, bool isIdentity, bool useBrackets, string collation)
        {
            // UseBrackets must be set before Name, because the Name setter reads it. In the other
            // order the name would be bracketed using the default false.
            UseBrackets = useBrackets;
            Name = name;
            OrderId = orderID;
            // New columns start selected and unfiltered, with OrderByIndex 0 and ascending order.
            Checked = true;
            Type = Translator.ConvertType(type);
            ConstraintType = Translator.ConvertConstraintType(constraintType);
            IsIdentity = isIdentity;
            WhereClause = string.Empty;
            OrderByIndex = 0;
            OrderByDirection = Types.OrderByDirection.Ascending;
            Collation = collation;
        }

        /// <summary>
        /// Leaves Name null and Checked false. Table.FindColumn returns a Column like this when
        /// nothing matches.
        /// </summary>
        public Column()
        {
        }

        public bool UseBrackets { get; private set; }

        public bool IsIdentity { get; set; }

        public Types.ColumnConstraintType ConstraintType { get; set; }

        public Types.SQL Type { get; set; }

        public long OrderId { get; set; }

        public string Name {
            get { return name; }

            set { name = Filter.SetBrackets(value, UseBrackets); }
        }

        public bool Checked { get; set; }

        public string WhereClause {
            get { return whereClause; }
            set { whereClause = Format.ToString(value); }
        }

        public int OrderByIndex { get; set; }

        public Types.OrderByDirection OrderByDirection { get; set; }

        public string Collation { get; set; }

    }
}
