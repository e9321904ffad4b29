// Part of the SQL Server stand-in: one database kept in an in-memory SQLite database, loaded from a
// T-SQL seed, with the SQL Server catalog the project queries computed from the loaded schema.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;
using SQLitePCL;

namespace SqlServerStandIn
{
    /// <summary>An error sent to the client as a SQL Server ERROR token.</summary>
    class SqlError : Exception
    {
        public int Number;
        public byte Class;

        public SqlError(int number, string message, byte cls = 16) : base(message) { Number = number; Class = cls; }
    }

    /// <summary>A SQL Server column type: name plus length (-1 = max) or precision and scale.</summary>
    class SqlType
    {
        public string Name;
        public int Len;
        public byte Prec = 18, Scale;

        static readonly Dictionary<string, int> XTypes = new Dictionary<string, int>
        {
            ["bigint"] = 127, ["binary"] = 173, ["bit"] = 104, ["char"] = 175, ["date"] = 40, ["datetime"] = 61, ["datetime2"] = 42,
            ["datetimeoffset"] = 43, ["decimal"] = 106, ["float"] = 62, ["image"] = 34, ["int"] = 56, ["money"] = 60, ["nchar"] = 239,
            ["ntext"] = 99, ["numeric"] = 108, ["nvarchar"] = 231, ["real"] = 59, ["smalldatetime"] = 58, ["smallint"] = 52,
            ["smallmoney"] = 122, ["text"] = 35, ["time"] = 41, ["tinyint"] = 48, ["uniqueidentifier"] = 36, ["varbinary"] = 165,
            ["varchar"] = 167, ["xml"] = 241, ["sysname"] = 231,
        };

        public static IEnumerable<string> Names => XTypes.Keys;

        /// <summary>Reads "decimal(10,2)", "nvarchar(max)", "int"; null for names that are no SQL Server type.</summary>
        public static SqlType Parse(string decl)
        {
            var m = Regex.Match(decl ?? "", @"^\s*(\w+)\s*(?:\(\s*(-?\w+)\s*(?:,\s*(\d+)\s*)?\))?\s*$");
            if (!m.Success || !XTypes.ContainsKey(m.Groups[1].Value.ToLowerInvariant())) return null;
            var t = new SqlType { Name = m.Groups[1].Value.ToLowerInvariant() };
            string a = m.Groups[2].Value;
            if (t.Name == "decimal" || t.Name == "numeric")
            {
                if (a != "") t.Prec = byte.Parse(a);
                if (m.Groups[3].Value != "") t.Scale = byte.Parse(m.Groups[3].Value);
            }
            else if (t.Name == "money") { t.Prec = 19; t.Scale = 4; }
            else if (t.Name == "smallmoney") { t.Prec = 10; t.Scale = 4; }
            else if (t.Name == "sysname") { t.Name = "nvarchar"; t.Len = 128; }
            else if (a != "") t.Len = a.Equals("max", StringComparison.OrdinalIgnoreCase) ? -1 : int.Parse(a);
            else if (t.Name == "text" || t.Name == "ntext" || t.Name == "image" || t.Name == "xml") t.Len = -1;
            else if (t.Name.Contains("char") || t.Name.Contains("binary")) t.Len = 1;
            return t;
        }

        public static SqlType Of(string decl) => Parse(decl) ?? throw new SqlError(2715, "Column, parameter, or variable: Cannot find data type " + decl + ".");

        /// <summary>The declaration written into SQLite (max as -1, so SQLite reads it as a type name).</summary>
        public string Decl => Name == "decimal" || Name == "numeric" ? $"{Name}({Prec},{Scale})" : Len != 0 ? $"{Name}({Len})" : Name;

        public int XType => XTypes[Name];

        public bool IsChar => Name.Contains("char") || Name.Contains("text") || Name == "xml";
    }

    class ColumnDef
    {
        public string Name, Collation;
        public SqlType Type;
        public bool Identity;
    }

    class KeyDef
    {
        public string Name, RefTable;
        public List<string> Columns = new List<string>(), RefColumns = new List<string>();
    }

    class TableDef
    {
        public int Id;
        public string Name;
        public bool IsView;
        public List<ColumnDef> Columns = new List<ColumnDef>();
        public KeyDef PrimaryKey;
        public List<KeyDef> ForeignKeys = new List<KeyDef>();
    }

    /// <summary>A result set (Names, Types, Rows of CLR values) or, with Names null, a row count (-1: none).</summary>
    class Result
    {
        public List<string> Names;
        public List<SqlType> Types;
        public List<object[]> Rows;
        public int Count = -1;
    }

    class Database
    {
        public const string Collation = "SQL_Latin1_General_CP1_CI_AS";
        public const string ProductVersion = "10.50.1600.1";
        public const string VersionText = "Microsoft SQL Server 2008 R2 (RTM) - " + ProductVersion + " (SQL Server stand-in over SQLite)";

        public readonly string Name;
        public readonly int Id;
        readonly object gate = new object();
        readonly SqliteConnection conn;
        readonly List<TableDef> objects = new List<TableDef>();
        readonly Dictionary<long, string> objectNames = new Dictionary<long, string>();
        readonly Dictionary<string, SqlType> columnTypes = new Dictionary<string, SqlType>(StringComparer.OrdinalIgnoreCase);
        int nextId = 1001;

        public Database(string name, int id, Func<List<Database>> all)
        {
            Name = name;
            Id = id;
            conn = new SqliteConnection("Data Source=:memory:");
            conn.Open();
            // SQL Server's default collation: case-insensitive, trailing spaces ignored
            conn.CreateCollation("SQLSERVER", (a, b) => string.Compare(a.TrimEnd(' '), b.TrimEnd(' '), StringComparison.OrdinalIgnoreCase));
            // date and time values compare as points in time, whatever their text form
            conn.CreateCollation("SQLDATE", (a, b) =>
                DateTimeOffset.TryParse(a, CultureInfo.InvariantCulture, DateTimeStyles.AssumeUniversal, out var x)
                && DateTimeOffset.TryParse(b, CultureInfo.InvariantCulture, DateTimeStyles.AssumeUniversal, out var y) ? x.CompareTo(y) : string.CompareOrdinal(a, b));
            conn.CreateFunction("object_name", (object oid) => Num(oid) is long l && objectNames.TryGetValue(l, out var n) ? n : null);
            conn.CreateFunction("object_name", (object oid, object dbid) => Num(oid) is long l && Num(dbid) == Id && objectNames.TryGetValue(l, out var n) ? n : null);
            // Only the last dotted part of the name is matched, with brackets trimmed, so a
            // database or schema prefix is ignored in this stub, unlike SQL Server, which resolves
            // that prefix.
            conn.CreateFunction("object_id", (string n) => objectNames.Where(p => Strip(n).Equals(p.Value, StringComparison.OrdinalIgnoreCase)).Select(p => (long?)p.Key).FirstOrDefault());
            conn.CreateFunction("db_name", () => Name);
            conn.CreateFunction("db_name", (object dbid) => all().FirstOrDefault(d => d.Id == Num(dbid))?.Name);
            conn.CreateFunction("db_id", () => (long)Id);
            // Only the Collation property is answered, with the same fixed collation for every
            // known database; other properties give null here, while SQL Server answers many more.
            conn.CreateFunction("databasepropertyex", (string db, string prop) =>
                all().Any(d => d.Name.Equals(db, StringComparison.OrdinalIgnoreCase)) && "Collation".Equals(prop, StringComparison.OrdinalIgnoreCase) ? Collation : null);
            // ProductVersion is the only server property here and always reads as the fixed
            // constant; SQL Server answers many other properties and reports its own build.
            conn.CreateFunction("serverproperty", (string prop) => "ProductVersion".Equals(prop, StringComparison.OrdinalIgnoreCase) ? ProductVersion : null);
            conn.CreateFunction("getdate", () => DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture), false);
            conn.CreateFunction("newid", () => Guid.NewGuid().ToString().ToUpperInvariant(), false);
            conn.CreateFunction("len", (string s) => s == null ? null : (long?)s.TrimEnd(' ').Length);
        }

        static long? Num(object o) => o == null || o is DBNull ? null : System.Convert.ToInt64(o, CultureInfo.InvariantCulture);

        static string Strip(string n) => (n ?? "").Split('.').Last().Trim('[', ']');

        // ---- seed loading ----------------------------------------------------------------------

        public void Load(string seedFile)
        {
            foreach (var st in Lexer.Split(Lexer.Lex(File.ReadAllText(seedFile))))
            {
                try
                {
                    if (st[0].Is("CREATE") && st.Count > 1 && st[1].Is("TABLE")) CreateTable(st);
                    else if (st[0].Is("CREATE") && st.Count > 1 && st[1].Is("VIEW")) CreateView(st);
                    else if (!st[0].Is("SET")) Exec(Translate(st, null));
                }
                catch (Exception e)
                {
                    throw new Exception($"{seedFile}: {e.Message} in: {Lexer.Render(st)}");
                }
            }
        }

        static string LastName(List<Tok> st, ref int i)
        {
            string name = st[i].Text;
            while (i + 2 < st.Count && st[i + 1].Is(".")) { i += 2; name = st[i].Text; }
            i++;
            return name;
        }

        static List<string> NameList(List<Tok> st, ref int i)
        {
            var list = new List<string>();
            int close = Lexer.Match(st, i);
            for (int k = i + 1; k < close; k++)
                if (st[k].IsName && !st[k].Is("ASC") && !st[k].Is("DESC")) list.Add(st[k].Text);
            i = close + 1;
            return list;
        }

        void CreateTable(List<Tok> st)
        {
            int i = 2;
            var table = new TableDef { Name = LastName(st, ref i), Id = nextId++ };
            int close = Lexer.Match(st, i);
            var defs = new List<string>();
            var triggers = new List<string>();
            int start = i + 1, depth = 0;
            for (int k = i + 1; k <= close; k++)
            {
                if (k == close || (depth == 0 && st[k].Is(",")))
                {
                    string def = Definition(table, st.GetRange(start, k - start), triggers);
                    if (def != null) defs.Add(def);
                    start = k + 1;
                }
                else if (st[k].Is("(")) depth++;
                else if (st[k].Is(")")) depth--;
            }
            Exec($"CREATE TABLE {Q(table.Name)} ({string.Join(", ", defs)})");
            // char(n) and nchar(n) hold their values padded with spaces
            var pad = string.Join(", ", table.Columns.Where(c => (c.Type.Name == "char" || c.Type.Name == "nchar") && c.Type.Len > 0)
                .Select(c => $"{Q(c.Name)} = CASE WHEN {Q(c.Name)} IS NOT NULL THEN printf('%-!{c.Type.Len}s', {Q(c.Name)}) END"));
            if (pad != "")
                foreach (var when in new[] { "INSERT", "UPDATE" })
                    triggers.Add($"CREATE TRIGGER {Q("pad " + when + " " + table.Name)} AFTER {when} ON {Q(table.Name)} BEGIN UPDATE {Q(table.Name)} SET {pad} WHERE rowid = NEW.rowid; END");
            foreach (var trig in triggers) Exec(trig);
            Add(table);
        }

        static readonly string[] ColumnWords = { "NOT", "NULL", "CONSTRAINT", "PRIMARY", "REFERENCES", "UNIQUE", "CHECK", "COLLATE", "IDENTITY", "ROWGUIDCOL" };

        /// <summary>Reads one column or table constraint; returns the SQLite column definition or null.</summary>
        string Definition(TableDef table, List<Tok> d, List<string> triggers)
        {
            int i = 0;
            string constraintName = null;
            ColumnDef col = null;
            string sql = null;
            if (!(d[0].Is("CONSTRAINT") || d[0].Is("PRIMARY") || d[0].Is("FOREIGN") || d[0].Is("UNIQUE") || d[0].Is("CHECK")))
            {
                col = new ColumnDef { Name = d[0].Text };
                int typeEnd = d.Count > 2 && d[2].Is("(") ? Lexer.Match(d, 2) : 1;
                col.Type = SqlType.Of(Lexer.Render(d.GetRange(1, typeEnd)));
                if (col.Type.IsChar) col.Collation = Collation;
                table.Columns.Add(col);
                sql = $"{Q(col.Name)} {col.Type.Decl}";
                i = typeEnd + 1;
            }
            while (i < d.Count)
            {
                var w = d[i];
                if (w.Is("CONSTRAINT")) { constraintName = d[i + 1].Text; i += 2; }
                else if (w.Is("IDENTITY"))
                {
                    col.Identity = true;
                    string seed = "1", step = "1";
                    i++;
                    if (i < d.Count && d[i].Is("("))
                    {
                        int end = Lexer.Match(d, i), comma = d.FindIndex(i, end - i, x => x.Is(","));
                        if (comma > 0)
                        {
                            seed = Lexer.Render(d.GetRange(i + 1, comma - i - 1));
                            step = Lexer.Render(d.GetRange(comma + 1, end - comma - 1));
                        }
                        i = end + 1;
                    }
                    // The next identity value is the column's current maximum plus the step, or
                    // the seed when the table is empty, so values freed by deleting the top rows
                    // come back; SQL Server keeps its own counter and does not reuse them.
                    triggers.Add($"CREATE TRIGGER {Q("identity " + table.Name)} AFTER INSERT ON {Q(table.Name)} WHEN NEW.{Q(col.Name)} IS NULL BEGIN " +
                        $"UPDATE {Q(table.Name)} SET {Q(col.Name)} = (SELECT IFNULL(MAX({Q(col.Name)}) + {step}, {seed}) FROM {Q(table.Name)}) WHERE rowid = NEW.rowid; END");
                }
                else if (w.Is("NOT") && i + 1 < d.Count && d[i + 1].Is("NULL")) { if (!col.Identity) sql += " NOT NULL"; i += 2; }
                else if (w.Is("COLLATE")) { col.Collation = d[i + 1].Text; i += 2; }
                else if (w.Is("DEFAULT"))
                {
                    int end = i + 1;
                    for (int depth = 0; end < d.Count && (depth > 0 || !ColumnWords.Any(d[end].Is)); end++)
                        depth += d[end].Is("(") ? 1 : d[end].Is(")") ? -1 : 0;
                    sql += " DEFAULT (" + Translate(d.GetRange(i + 1, end - i - 1), null) + ")";
                    i = end;
                    constraintName = null;
                }
                else if (w.Is("PRIMARY"))
                {
                    // A primary key is only recorded for the catalog: neither it nor a foreign
                    // key, UNIQUE or CHECK constraint is declared to SQLite, so none of them is
                    // enforced in this stub, unlike SQL Server.
                    i += 2;
                    while (i < d.Count && (d[i].Is("CLUSTERED") || d[i].Is("NONCLUSTERED"))) i++;
                    table.PrimaryKey = new KeyDef { Name = constraintName ?? "PK__" + table.Name };
                    table.PrimaryKey.Columns = col != null ? new List<string> { col.Name } : NameList(d, ref i);
                    constraintName = null;
                }
                else if (w.Is("FOREIGN") || w.Is("REFERENCES"))
                {
                    var fk = new KeyDef();
                    if (w.Is("FOREIGN")) { i += 2; fk.Columns = NameList(d, ref i); }
                    else fk.Columns.Add(col.Name);
                    i++;
                    fk.RefTable = LastName(d, ref i);
                    if (i < d.Count && d[i].Is("(")) fk.RefColumns = NameList(d, ref i);
                    fk.Name = constraintName ?? "FK__" + table.Name + "__" + string.Join("_", fk.Columns);
                    table.ForeignKeys.Add(fk);
                    constraintName = null;
                }
                else if (w.Is("(")) i = Lexer.Match(d, i) + 1;
                else i++;
            }
            // Every character and uniqueidentifier column compares through the SQLSERVER collation
            // whatever COLLATE clause was declared; the declared name only reaches the catalog,
            // while SQL Server compares by the declared collation.
            if (col != null && (col.Type.IsChar || col.Type.Name == "uniqueidentifier")) sql += " COLLATE SQLSERVER";
            if (col != null && (col.Type.Name.Contains("date") || col.Type.Name == "time")) sql += " COLLATE SQLDATE";
            return sql;
        }

        void CreateView(List<Tok> st)
        {
            int i = 2;
            var view = new TableDef { Name = LastName(st, ref i), Id = nextId++, IsView = true };
            Exec($"CREATE VIEW {Q(view.Name)} AS " + Translate(st.GetRange(i + 1, st.Count - i - 1), null));
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = $"PRAGMA table_info({Q(view.Name)})";
                using var r = cmd.ExecuteReader();
                while (r.Read()) view.Columns.Add(new ColumnDef { Name = r.GetString(1), Type = SqlType.Parse(r.GetString(2)) });
            }
            // A view column SQLite gives no known type takes one from the first non-null value
            // found, or int when there is none; SQL Server types view columns from the view's
            // definition.
            foreach (var c in view.Columns.Where(c => c.Type == null))
            {
                var rows = Query($"SELECT {Q(c.Name)} FROM {Q(view.Name)} WHERE {Q(c.Name)} IS NOT NULL LIMIT 1", null).Rows;
                c.Type = Infer(rows, 0);
            }
            foreach (var c in view.Columns.Where(c => c.Type.IsChar)) c.Collation = Collation;
            Add(view);
        }

        void Add(TableDef t)
        {
            objects.Add(t);
            objectNames[t.Id] = t.Name;
            foreach (var c in t.Columns)
                if (!columnTypes.TryGetValue(c.Name, out var known) || !known.IsChar) columnTypes[c.Name] = c.Type;
        }

        static string Q(string name) => "\"" + name.Replace("\"", "\"\"") + "\"";

        // ---- catalog ---------------------------------------------------------------------------

        /// <summary>Writes the SQL Server catalog tables of this database from the loaded schema.</summary>
        public void BuildCatalog(List<Database> all)
        {
            Exec("CREATE TABLE sysdatabases (name nvarchar(128) COLLATE SQLSERVER, dbid smallint)");
            Exec("CREATE TABLE sysusers (uid smallint, name nvarchar(128) COLLATE SQLSERVER)");
            Exec("CREATE TABLE sysobjects (name nvarchar(128) COLLATE SQLSERVER, id int, xtype char(2), type char(2), uid smallint, parent_obj int)");
            Exec("CREATE TABLE syscolumns (name nvarchar(128) COLLATE SQLSERVER, id int, xtype tinyint, xusertype smallint, colorder smallint, status tinyint, collation nvarchar(128))");
            Exec("CREATE TABLE systypes (name nvarchar(128) COLLATE SQLSERVER, xtype tinyint, xusertype smallint)");
            Exec("CREATE TABLE sysforeignkeys (constid int, fkeyid int, rkeyid int, fkey smallint, rkey smallint, keyno smallint)");
            Exec("CREATE TABLE \"INFORMATION_SCHEMA.TABLE_CONSTRAINTS\" (CONSTRAINT_CATALOG nvarchar(128), CONSTRAINT_SCHEMA nvarchar(128), CONSTRAINT_NAME nvarchar(128) COLLATE SQLSERVER, " +
                "TABLE_CATALOG nvarchar(128), TABLE_SCHEMA nvarchar(128), TABLE_NAME nvarchar(128) COLLATE SQLSERVER, CONSTRAINT_TYPE varchar(11))");
            Exec("CREATE TABLE \"INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE\" (TABLE_CATALOG nvarchar(128), TABLE_SCHEMA nvarchar(128), TABLE_NAME nvarchar(128) COLLATE SQLSERVER, " +
                "COLUMN_NAME nvarchar(128) COLLATE SQLSERVER, CONSTRAINT_CATALOG nvarchar(128), CONSTRAINT_SCHEMA nvarchar(128), CONSTRAINT_NAME nvarchar(128) COLLATE SQLSERVER)");
            // with these indexes a column's PRIMARY KEY row (written first) joins before its FOREIGN KEY row
            Exec("CREATE INDEX ccu_column ON \"INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE\" (COLUMN_NAME, TABLE_NAME)");
            Exec("CREATE INDEX tc_name ON \"INFORMATION_SCHEMA.TABLE_CONSTRAINTS\" (CONSTRAINT_NAME, TABLE_NAME)");
            foreach (var d in all) Insert("sysdatabases", d.Name, d.Id);
            // Only dbo and guest exist here and every object is written with uid 1, unlike a SQL
            // Server database, which also holds users such as sys and INFORMATION_SCHEMA.
            Insert("sysusers", 1, "dbo");
            Insert("sysusers", 2, "guest");
            foreach (var n in SqlType.Names) Insert("systypes", n, SqlType.Parse(n).XType, n == "sysname" ? 256 : SqlType.Parse(n).XType);
            foreach (var t in objects)
            {
                string kind = t.IsView ? "V" : "U";
                Insert("sysobjects", t.Name, t.Id, kind, kind, 1, 0);
                for (int i = 0; i < t.Columns.Count; i++)
                {
                    var c = t.Columns[i];
                    Insert("syscolumns", c.Name, t.Id, c.Type.XType, c.Type.XType, i + 1, c.Identity ? 128 : 0, c.Collation);
                }
            }
            foreach (var t in objects.Where(o => o.PrimaryKey != null).ToList())
                Constraint(t, t.PrimaryKey, "PK", "PRIMARY KEY");
            foreach (var t in objects.ToList())
                foreach (var fk in t.ForeignKeys)
                {
                    var r = objects.FirstOrDefault(o => o.Name.Equals(fk.RefTable, StringComparison.OrdinalIgnoreCase)) ?? throw new Exception($"{Name}: {t.Name} references the unknown table {fk.RefTable}");
                    var refCols = fk.RefColumns.Count > 0 ? fk.RefColumns : r.PrimaryKey?.Columns ?? new List<string>();
                    int id = Constraint(t, fk, "F", "FOREIGN KEY");
                    for (int k = 0; k < fk.Columns.Count && k < refCols.Count; k++)
                        Insert("sysforeignkeys", id, t.Id, r.Id, ColOrder(t, fk.Columns[k]), ColOrder(r, refCols[k]), k + 1);
                }
        }

        int Constraint(TableDef t, KeyDef key, string xtype, string type)
        {
            int id = nextId++;
            objectNames[id] = key.Name;
            Insert("sysobjects", key.Name, id, xtype, xtype, 1, t.Id);
            Insert("INFORMATION_SCHEMA.TABLE_CONSTRAINTS", Name, "dbo", key.Name, Name, "dbo", t.Name, type);
            foreach (var c in key.Columns) Insert("INFORMATION_SCHEMA.CONSTRAINT_COLUMN_USAGE", Name, "dbo", t.Name, ColName(t, c), Name, "dbo", key.Name);
            return id;
        }

        static int ColOrder(TableDef t, string col) => t.Columns.FindIndex(c => c.Name.Equals(col, StringComparison.OrdinalIgnoreCase)) + 1;

        static string ColName(TableDef t, string col) => t.Columns.FirstOrDefault(c => c.Name.Equals(col, StringComparison.OrdinalIgnoreCase))?.Name ?? col;

        void Insert(string table, params object[] values)
        {
            using var cmd = conn.CreateCommand();
            cmd.CommandText = $"INSERT INTO {Q(table)} VALUES ({string.Join(", ", values.Select((v, i) => "$p" + i))})";
            for (int i = 0; i < values.Length; i++) cmd.Parameters.AddWithValue("$p" + i, values[i] ?? DBNull.Value);
            cmd.ExecuteNonQuery();
        }

        void Exec(string sql)
        {
            using var cmd = conn.CreateCommand();
            cmd.CommandText = sql;
            cmd.ExecuteNonQuery();
        }

        // ---- running batches -------------------------------------------------------------------

        string Translate(List<Tok> st, Dictionary<string, object> ps) =>
            Translator.Translate(st, n => n.StartsWith("@") ? (ps != null && ps.TryGetValue(n, out var v) && v is string ? SqlType.Of("nvarchar") : null)
                : columnTypes.TryGetValue(n, out var type) ? type : null);

        /// <summary>Runs a T-SQL batch; results up to the first error, then that error (or null).</summary>
        public (List<Result>, SqlError) Run(string batch, Dictionary<string, object> ps)
        {
            var results = new List<Result>();
            lock (gate)
            {
                try
                {
                    // A batch naming both sp_xml_preparedocument and OPENXML is not executed: one
                    // result is computed by OrderTables from the loaded foreign keys, and the
                    // batch's other statements are skipped.
                    if (Regex.IsMatch(batch, "sp_xml_preparedocument", RegexOptions.IgnoreCase) && Regex.IsMatch(batch, "OPENXML", RegexOptions.IgnoreCase))
                    {
                        results.Add(OrderTables(batch));
                        return (results, null);
                    }
                    foreach (var st in Lexer.Split(Lexer.Lex(batch)))
                        results.Add(Statement(st, ps));
                }
                catch (SqlError e) { return (results, e); }
                catch (SqliteException e) { return (results, FromSqlite(e)); }
                catch (InvalidOperationException e) when (e.Message.Contains("parameters"))
                {
                    return (results, new SqlError(137, "Must declare the scalar variable \"" + Regex.Match(e.Message, "@\\w+").Value + "\"."));
                }
                catch (Exception e) { return (results, new SqlError(50000, e.Message)); }
            }
            return (results, null);
        }

        static readonly Regex SetOption = new Regex(@"^SET\s+(NOCOUNT|ANSI_\w+|QUOTED_IDENTIFIER|ARITHABORT|CONCAT_NULL_YIELDS_NULL|NUMERIC_ROUNDABORT|XACT_ABORT|IMPLICIT_TRANSACTIONS|IDENTITY_INSERT\s.*|FMTONLY|TEXTSIZE\s+\d+|LANGUAGE\s.*|DATEFORMAT\s.*|DATEFIRST\s.*|LOCK_TIMEOUT\s.*|TRANSACTION\s+ISOLATION\s+LEVEL\s.*|DEADLOCK_PRIORITY\s.*)(\s+(ON|OFF))?$", RegexOptions.IgnoreCase);

        Result Statement(List<Tok> st, Dictionary<string, object> ps)
        {
            var first = st[0];
            // Each SET option this pattern knows is accepted and ignored with an empty result, so
            // options such as NOCOUNT or IDENTITY_INSERT change nothing here, unlike SQL Server.
            if (first.Is("SET") && SetOption.IsMatch(Lexer.Render(st))) return new Result();
            if (first.Is("EXEC") || first.Is("EXECUTE") || (first.IsName && !IsKeyword(first.Text)))
            {
                // Every EXEC, and every statement opening with a name that is no keyword, fails
                // with error 2812, including system procedures that SQL Server provides.
                int i = first.Is("EXEC") || first.Is("EXECUTE") ? 1 : 0;
                string proc = string.Concat(st.Skip(i).TakeWhile((x, k) => k % 2 == 0 ? x.IsName : x.Is(".")).Select(x => x.Text));
                throw new SqlError(2812, $"Could not find stored procedure '{proc}'.");
            }
            // Any other statement, such as DECLARE, IF or CREATE, fails with error 40000 here,
            // where SQL Server would run it.
            if (!(first.Is("SELECT") || first.Is("WITH") || first.Is("INSERT") || first.Is("UPDATE") || first.Is("DELETE") || first.Is("(")))
                throw new SqlError(40000, $"The SQL Server stand-in cannot run this statement: {Lexer.Render(st)}", 16);
            return Query(Translate(st, ps), ps);
        }

        static bool IsKeyword(string w) => Regex.IsMatch(w, "^(SELECT|WITH|INSERT|UPDATE|DELETE|SET|DECLARE|IF|WHILE|BEGIN|CREATE|DROP|ALTER|USE|PRINT|RETURN|GRANT|TRUNCATE|OPEN|CLOSE|FETCH|DEALLOCATE|COMMIT|ROLLBACK|SAVE|MERGE|RAISERROR|THROW|WAITFOR|GOTO|BREAK|CONTINUE|DBCC|BACKUP|RESTORE|KILL|REVOKE|DENY|BULK|CHECKPOINT|RECONFIGURE|SHUTDOWN|READTEXT|WRITETEXT|UPDATETEXT)$", RegexOptions.IgnoreCase);

        Result Query(string sql, Dictionary<string, object> ps)
        {
            using var cmd = conn.CreateCommand();
            cmd.CommandText = sql;
            if (ps != null)
                foreach (var p in ps.Where(p => Regex.IsMatch(sql, Regex.Escape(p.Key) + @"\b", RegexOptions.IgnoreCase)))
                    cmd.Parameters.AddWithValue(p.Key, ToSqlite(p.Value));
            using var r = cmd.ExecuteReader();
            if (r.FieldCount == 0) return new Result { Count = r.RecordsAffected };
            var res = new Result { Names = new List<string>(), Types = new List<SqlType>(), Rows = new List<object[]>() };
            var decl = DeclaredTypes(sql);
            for (int i = 0; i < r.FieldCount; i++)
            {
                string name = r.GetName(i);
                // An unnamed column is recognized only by this pattern on SQLite's name for a
                // column without a declared type; SQL Server leaves every unaliased expression
                // column unnamed.
                res.Names.Add(decl[i] == null && Regex.IsMatch(name, @"^[\d\-'(]|[()'|+*/]") ? "" : name);
            }
            while (r.Read())
            {
                var row = new object[r.FieldCount];
                for (int i = 0; i < row.Length; i++) row[i] = r.IsDBNull(i) ? null : r.GetValue(i);
                res.Rows.Add(row);
            }
            for (int i = 0; i < r.FieldCount; i++)
            {
                // Columns without a declared type take a type inferred from their values, so an
                // all-null expression column reads as int; SQL Server types an expression from the
                // expression itself.
                res.Types.Add(SqlType.Parse(decl[i]) ?? Infer(res.Rows, i));
                foreach (var row in res.Rows) row[i] = ToClr(res.Types[i], row[i]);
            }
            return res;
        }

        /// <summary>The declared type of each result column (null for expressions), with its length or precision.</summary>
        List<string> DeclaredTypes(string sql)
        {
            raw.sqlite3_prepare_v2(conn.Handle, sql, out sqlite3_stmt stmt, out string _);
            using (stmt)
                return Enumerable.Range(0, raw.sqlite3_column_count(stmt)).Select(i => raw.sqlite3_column_decltype(stmt, i).utf8_to_string()).ToList();
        }

        /// <summary>
        /// Decimal parameters are sent to SQLite as double, so they carry only double precision,
        /// while SQL Server keeps a decimal parameter exact.
        /// </summary>
        static object ToSqlite(object v) => v switch
        {
            null => DBNull.Value,
            bool b => b ? 1L : 0L,
            DateTime d => d.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture),
            DateTimeOffset d => d.ToString("yyyy-MM-dd HH:mm:ss.fffffff zzz", CultureInfo.InvariantCulture),
            TimeSpan t => t.ToString("c", CultureInfo.InvariantCulture),
            Guid g => g.ToString().ToUpperInvariant(),
            decimal m => (double)m,
            _ => v,
        };

        static SqlType Infer(List<object[]> rows, int i)
        {
            var values = rows.Select(r => r[i]).Where(v => v != null).ToList();
            if (values.Any(v => v is string)) return new SqlType { Name = "nvarchar", Len = Math.Max(1, values.Max(v => System.Convert.ToString(v, CultureInfo.InvariantCulture).Length)) };
            if (values.Any(v => v is byte[])) return new SqlType { Name = "varbinary", Len = Math.Max(1, values.OfType<byte[]>().Max(b => b.Length)) };
            if (values.Any(v => v is double)) return new SqlType { Name = "float" };
            if (values.Any(v => v is long l && (l > int.MaxValue || l < int.MinValue))) return new SqlType { Name = "bigint" };
            return new SqlType { Name = "int" };
        }

        static readonly string[] DateFormats = { "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-dd", "yyyyMMdd", "yyyyMMdd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm", "yyyy-MM-ddTHH:mm" };

        /// <summary>A SQLite value as the CLR value SqlDataReader gives for the SQL Server type.</summary>
        static object ToClr(SqlType t, object v)
        {
            if (v == null) return null;
            var inv = CultureInfo.InvariantCulture;
            try
            {
                switch (t.Name)
                {
                    case "tinyint": return System.Convert.ToByte(v, inv);
                    case "smallint": return System.Convert.ToInt16(v, inv);
                    case "int": return System.Convert.ToInt32(v, inv);
                    case "bigint": return System.Convert.ToInt64(v, inv);
                    case "bit": return v is string s0 ? s0 == "1" || s0.Equals("true", StringComparison.OrdinalIgnoreCase) : System.Convert.ToDouble(v, inv) != 0;
                    case "float": return System.Convert.ToDouble(v, inv);
                    case "real": return System.Convert.ToSingle(v, inv);
                    case "decimal": case "numeric": case "money": case "smallmoney":
                        return Math.Round(v is double d ? (decimal)d : System.Convert.ToDecimal(v, inv), t.Scale);
                    case "date": case "datetime": case "datetime2": case "smalldatetime":
                        var s = ((string)v).Trim();
                        return DateTime.TryParseExact(s, DateFormats, inv, DateTimeStyles.None, out var dt) ? dt : DateTime.Parse(s, inv);
                    case "datetimeoffset": return DateTimeOffset.Parse((string)v, inv);
                    case "time": return TimeSpan.Parse((string)v, inv);
                    case "uniqueidentifier": return v is byte[] g ? new Guid(g) : Guid.Parse((string)v);
                    case "binary": case "varbinary": case "image": return v is byte[] ? v : System.Text.Encoding.UTF8.GetBytes(System.Convert.ToString(v, inv));
                    default:
                        string str = v is double dd ? dd.ToString("R", inv) : v is byte[] bb ? System.Text.Encoding.UTF8.GetString(bb) : System.Convert.ToString(v, inv);
                        return (t.Name == "char" || t.Name == "nchar") && t.Len > str.Length ? str.PadRight(t.Len) : str;
                }
            }
            catch (Exception e) when (e is FormatException || e is InvalidCastException || e is OverflowException)
            {
                throw new SqlError(245, $"Conversion failed when converting the value '{v}' to data type {t.Name}.");
            }
        }

        static SqlError FromSqlite(SqliteException e)
        {
            string m = Regex.Match(e.Message, "'(.*)'").Groups[1].Value;
            Match x;
            if ((x = Regex.Match(m, "^no such table: (?:main\\.)?(.*)$")).Success) return new SqlError(208, $"Invalid object name '{x.Groups[1].Value}'.");
            if ((x = Regex.Match(m, "^no such column: (.*)$")).Success) return new SqlError(207, $"Invalid column name '{x.Groups[1].Value}'.");
            if ((x = Regex.Match(m, "^no such function: (.*)$")).Success) return new SqlError(195, $"'{x.Groups[1].Value}' is not a recognized built-in function name.");
            if ((x = Regex.Match(m, "^near \"(.*)\": syntax error$")).Success) return new SqlError(102, $"Incorrect syntax near '{x.Groups[1].Value}'.", 15);
            if (m == "incomplete input") return new SqlError(102, "Incorrect syntax near the end of the statement.", 15);
            if ((x = Regex.Match(m, "^ambiguous column name: (.*)$")).Success) return new SqlError(209, $"Ambiguous column name '{x.Groups[1].Value}'.");
            // SQLite errors matched by none of the patterns above come back as error 50000 with
            // SQLite's text, not the number SQL Server would give.
            return new SqlError(50000, m == "" ? e.Message : m);
        }

        // ---- the table-ordering batches --------------------------------------------------------

        /// <summary>
        /// Answers the batches that rank tables with sp_xml_preparedocument/OPENXML: each id's level is
        /// the longest chain of foreign keys from a selected table down to it (self references left
        /// out), and tables come by level, then name.
        /// </summary>
        Result OrderTables(string batch)
        {
            var xml = Regex.Match(batch, "<items.*</items>", RegexOptions.Singleline | RegexOptions.IgnoreCase).Value;
            // The XML is not parsed: every id attribute inside the items element is taken by
            // pattern, and ids naming no known object are dropped below.
            var ids = Regex.Matches(xml, "id\\s*=\\s*[\"']+(-?\\d+)").Select(m => int.Parse(m.Groups[1].Value)).Distinct().ToList();
            var parents = objects.ToDictionary(o => o.Id, o => o.ForeignKeys
                .Select(f => objects.FirstOrDefault(r => r.Name.Equals(f.RefTable, StringComparison.OrdinalIgnoreCase))?.Id ?? 0)
                .Where(p => p != 0 && p != o.Id).Distinct().ToList());
            var level = new Dictionary<int, int?>();
            int? Level(int id, HashSet<int> path)
            {
                if (level.TryGetValue(id, out var known)) return known;
                if (!path.Add(id)) return null;
                int? best = ids.Contains(id) ? 0 : null;
                foreach (var p in parents.TryGetValue(id, out var ps) ? ps : new List<int>())
                    if (Level(p, path) is int l && (best == null || l + 1 > best)) best = l + 1;
                path.Remove(id);
                return level[id] = best;
            }
            var ordered = ids.Where(id => objectNames.ContainsKey(id)).OrderBy(id => Level(id, new HashSet<int>()) ?? 0)
                .ThenBy(id => objectNames[id], StringComparer.OrdinalIgnoreCase).ToList();

            // Only the batch's last SELECT is run; when it names TableId the rows are built
            // directly, otherwise its variables are replaced by the temporary ordered_tables
            // table.
            string last = batch.Substring(Regex.Matches(batch, @"\bselect\b", RegexOptions.IgnoreCase).Last().Index);
            if (Regex.IsMatch(last, @"\bTableId\b", RegexOptions.IgnoreCase))
                return new Result
                {
                    Names = new List<string> { "TableId", "TableName" },
                    Types = new List<SqlType> { SqlType.Of("int"), SqlType.Of("nvarchar(128)") },
                    Rows = ordered.Select(id => new object[] { id, objectNames[id] }).ToList(),
                };
            Exec("DROP TABLE IF EXISTS temp.ordered_tables");
            Exec("CREATE TEMP TABLE ordered_tables (order_id int, id int, name varchar(255))");
            for (int i = 0; i < ordered.Count; i++) Insert("ordered_tables", i + 1, ordered[i], objectNames[ordered[i]]);
            var toks = Lexer.Lex(last);
            for (int i = 0; i < toks.Count; i++)
                if (toks[i].Kind == K.Var) toks[i] = new Tok(K.Ident, "ordered_tables");
            try { return Query(Translate(toks, null), null); }
            finally { Exec("DROP TABLE temp.ordered_tables"); }
        }
    }
}
