/*
 * Holds the table and view lists read from the database and the free SQL queries a template
 * scripts; each list starts empty rather than null.
 */
using System.Collections.Generic;
using SQLDumper.Core.Structure;

namespace SQLDumper.Templates
{
    public class DataDef
    {
        public DataDef()
        {
            Tables = new List<Table>();
            Views = new List<Table>();
            SqlQueries = new List<TSqlQuery>();
        }

        public List<Table> Tables { get; set; }

        public List<Table> Views { get; set; }

        public List<TSqlQuery> SqlQueries { get; set; }
    }
}
