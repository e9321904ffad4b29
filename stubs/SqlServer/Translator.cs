// Part of the SQL Server stand-in: reads T-SQL text into tokens, splits batches into statements and
// rewrites the T-SQL idioms the project sends into SQLite's dialect.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>
    /// Turns T-SQL text into tokens, cuts a batch into statements and rewrites each statement for
    /// SQLite: Lex feeds Split, and Translate runs its passes over one statement's tokens in a
    /// fixed order (names, word changes, conversions, TOP, aliases, concatenation) before Render
    /// joins them back into text.
    /// </summary>
    enum K { Word, Ident, Str, Num, Hex, Var, Op }

    class Tok
    {
        public K Kind;
        public string Text;

        public Tok(K kind, string text) { Kind = kind; Text = text; }

        public bool Is(string s) => (Kind == K.Word || Kind == K.Op) && string.Equals(Text, s, StringComparison.OrdinalIgnoreCase);

        public bool IsName => Kind == K.Word || Kind == K.Ident;

        public string Sql => Kind switch
        {
            K.Ident => "\"" + Text.Replace("\"", "\"\"") + "\"",
            K.Str => "'" + Text.Replace("'", "''") + "'",
            K.Hex => "X'" + (Text.Length % 2 == 1 ? "0" : "") + Text + "'",
            _ => Text,
        };
    }

    static class Lexer
    {
        public static List<Tok> Lex(string s)
        {
            var list = new List<Tok>();
            int i = 0, n = s.Length;
            while (i < n)
            {
                char c = s[i];
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '-' && i + 1 < n && s[i + 1] == '-') { while (i < n && s[i] != '\n') i++; continue; }
                if (c == '/' && i + 1 < n && s[i + 1] == '*')
                {
                    int end = s.IndexOf("*/", i + 2, StringComparison.Ordinal);
                    i = end < 0 ? n : end + 2;
                    continue;
                }
                // The N prefix is dropped, so N'x' and 'x' both become the same plain string token
                // and Unicode literals get no separate handling.
                if ((c == 'N' || c == 'n') && i + 1 < n && s[i + 1] == '\'') { i++; c = '\''; }
                if (c == '\'' || c == '[' || c == '"')
                {
                    char close = c == '[' ? ']' : c;
                    var sb = new StringBuilder();
                    i++;
                    while (i < n)
                    {
                        if (s[i] == close)
                        {
                            if (i + 1 < n && s[i + 1] == close) { sb.Append(close); i += 2; continue; }
                            break;
                        }
                        sb.Append(s[i++]);
                    }
                    if (i >= n) throw new SqlError(105, "Unclosed quotation mark after the character string '" + sb + "'.");
                    i++;
                    list.Add(new Tok(c == '\'' ? K.Str : K.Ident, sb.ToString()));
                    continue;
                }
                if (c == '0' && i + 1 < n && (s[i + 1] == 'x' || s[i + 1] == 'X'))
                {
                    int st = i + 2;
                    i = st;
                    while (i < n && Uri.IsHexDigit(s[i])) i++;
                    list.Add(new Tok(K.Hex, s.Substring(st, i - st)));
                    continue;
                }
                if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1])))
                {
                    int st = i;
                    while (i < n && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                    if (i < n && (s[i] == 'e' || s[i] == 'E') && i + 1 < n && (char.IsDigit(s[i + 1]) || s[i + 1] == '-' || s[i + 1] == '+'))
                    {
                        i += 2;
                        while (i < n && char.IsDigit(s[i])) i++;
                    }
                    list.Add(new Tok(K.Num, s.Substring(st, i - st)));
                    continue;
                }
                if (char.IsLetter(c) || c == '_' || c == '@' || c == '#')
                {
                    int st = i;
                    i++;
                    while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '@' || s[i] == '#' || s[i] == '$')) i++;
                    list.Add(new Tok(c == '@' ? K.Var : K.Word, s.Substring(st, i - st)));
                    continue;
                }
                string two = i + 1 < n ? s.Substring(i, 2) : "";
                if (two == "<=" || two == ">=" || two == "<>" || two == "!=" || two == "||" || two == "!<" || two == "!>")
                {
                    list.Add(new Tok(K.Op, two));
                    i += 2;
                    continue;
                }
                list.Add(new Tok(K.Op, c.ToString()));
                i++;
            }
            return list;
        }

        /// <summary>Index of the ')' closing the '(' at i (or the last index).</summary>
        public static int Match(List<Tok> t, int i)
        {
            int depth = 0;
            for (int k = i; k < t.Count; k++)
            {
                if (t[k].Is("(")) depth++;
                else if (t[k].Is(")") && --depth == 0) return k;
            }
            return t.Count - 1;
        }

        static readonly HashSet<string> Starters = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "INSERT", "UPDATE", "DELETE", "DECLARE", "EXEC", "EXECUTE", "CREATE", "DROP", "ALTER", "USE", "PRINT", "IF", "WHILE", "RETURN",
        };

        /// <summary>Splits a batch at ';', GO and the keywords that start a T-SQL statement.</summary>
        public static List<List<Tok>> Split(List<Tok> toks)
        {
            var all = new List<List<Tok>>();
            var cur = new List<Tok>();
            int depth = 0;
            foreach (var t in toks)
            {
                // GO ends a statement here, unlike SQL Server, where GO is recognised only by
                // client tools as a batch separator and the server rejects it.
                if (depth == 0 && (t.Is(";") || t.Is("GO")))
                {
                    if (cur.Count > 0) all.Add(cur);
                    cur = new List<Tok>();
                    continue;
                }
                if (depth == 0 && cur.Count > 0 && t.Kind == K.Word && StartsStatement(t, cur))
                {
                    all.Add(cur);
                    cur = new List<Tok>();
                }
                if (t.Is("(")) depth++;
                if (t.Is(")")) depth--;
                cur.Add(t);
            }
            if (cur.Count > 0) all.Add(cur);
            return all;
        }

        static bool StartsStatement(Tok t, List<Tok> cur)
        {
            Tok first = cur[0], prev = cur[cur.Count - 1];
            if ((prev.Is("ON") || prev.Is("FOR")) && (t.Is("DELETE") || t.Is("UPDATE"))) return false;
            if (t.Is("SELECT"))
                return !(prev.Is("UNION") || prev.Is("ALL") || prev.Is("EXCEPT") || prev.Is("INTERSECT") || prev.Is("AS")
                    || first.Is("INSERT") || first.Is("CREATE") || first.Is("WITH") || first.Is("DECLARE"));
            if (t.Is("SET")) return !first.Is("UPDATE");
            return Starters.Contains(t.Text);
        }

        public static string Render(IEnumerable<Tok> toks)
        {
            var sb = new StringBuilder();
            Tok last = null;
            foreach (var t in toks)
            {
                if (last != null && !t.Is(".") && !last.Is(".")) sb.Append(' ');
                sb.Append(t.Sql);
                last = t;
            }
            return sb.ToString();
        }
    }

    /// <summary>Rewrites one T-SQL statement for SQLite.</summary>
    class Translator
    {
        readonly List<Tok> t;
        readonly Func<string, SqlType> typeOf;

        Translator(List<Tok> toks, Func<string, SqlType> typeOf)
        {
            t = new List<Tok>(toks);
            this.typeOf = typeOf;
        }

        /// <param name="typeOf">The type of a column or parameter name, or null.</param>
        public static string Translate(List<Tok> toks, Func<string, SqlType> typeOf)
        {
            var tr = new Translator(toks, typeOf);
            tr.Names();
            tr.Simple();
            tr.Convert();
            tr.Top();
            tr.Aliases();
            tr.Concat();
            return Lexer.Render(tr.t);
        }

        /// <summary>db.owner.name and owner.name lose their prefix; INFORMATION_SCHEMA.X is one name.</summary>
        void Names()
        {
            for (int i = 0; i < t.Count; i++)
            {
                if (!t[i].IsName || i + 1 >= t.Count || !t[i + 1].Is(".") || (i > 0 && t[i - 1].Is("."))) continue;
                int k = i;
                var parts = new List<Tok> { t[i] };
                while (k + 2 < t.Count && t[k + 1].Is("."))
                {
                    if (t[k + 2].IsName || t[k + 2].Is("*")) { parts.Add(t[k + 2]); k += 2; }
                    else if (t[k + 2].Is(".")) { parts.Add(null); k++; }
                    else break;
                }
                int drop = parts.FindLastIndex(p => p == null || p.Text.Equals("dbo", StringComparison.OrdinalIgnoreCase));
                if (drop >= 0 && drop < parts.Count - 1) parts.RemoveRange(0, drop + 1);
                if (parts.Count >= 2 && parts[0].Text.Equals("INFORMATION_SCHEMA", StringComparison.OrdinalIgnoreCase))
                {
                    parts[1] = new Tok(K.Ident, "INFORMATION_SCHEMA." + parts[1].Text.ToUpperInvariant());
                    parts.RemoveAt(0);
                }
                var repl = new List<Tok>();
                foreach (var p in parts)
                {
                    if (repl.Count > 0) repl.Add(new Tok(K.Op, "."));
                    repl.Add(p);
                }
                t.RemoveRange(i, k - i + 1);
                t.InsertRange(i, repl);
                i += repl.Count - 1;
            }
        }

        /// <summary>Word-for-word changes: ISNULL, LEN, @@VERSION, table hints, INSERT without INTO.</summary>
        void Simple()
        {
            for (int i = 0; i < t.Count; i++)
            {
                // @@VERSION becomes the fixed text Database.VersionText rather than the text of a
                // running server.
                if (t[i].Is("ISNULL") && i + 1 < t.Count && t[i + 1].Is("(")) t[i] = new Tok(K.Word, "IFNULL");
                else if (t[i].Kind == K.Var && t[i].Text.Equals("@@VERSION", StringComparison.OrdinalIgnoreCase)) t[i] = new Tok(K.Str, Database.VersionText);
                else if (t[i].Is("WITH") && i + 2 < t.Count && t[i + 1].Is("(") && (t[i + 2].Is("NOLOCK") || t[i + 2].Is("READUNCOMMITTED") || t[i + 2].Is("ROWLOCK")))
                    t.RemoveRange(i, Lexer.Match(t, i + 1) - i + 1);
            }
            if (t.Count > 1 && t[0].Is("INSERT") && !t[1].Is("INTO")) t.Insert(1, new Tok(K.Word, "INTO"));
            if (t.Count > 1 && t[0].Is("DELETE") && !t[1].Is("FROM")) t.Insert(1, new Tok(K.Word, "FROM"));
        }

        /// <summary>CONVERT(type, x[, style]) and CAST(x AS type) -> CAST(x AS affinity); a decimal column as text keeps its scale.</summary>
        void Convert()
        {
            for (int i = 0; i < t.Count; i++)
            {
                if (i + 1 >= t.Count || !t[i + 1].Is("(") || !(t[i].Is("CONVERT") || t[i].Is("CAST"))) continue;
                int close = Lexer.Match(t, i + 1);
                var args = Args(i + 1, close);
                List<Tok> expr;
                string type;
                // A third CONVERT argument, the style, is ignored here, unlike SQL Server, which
                // formats dates and numbers by it.
                if (t[i].Is("CONVERT") && args.Count >= 2)
                {
                    expr = t.GetRange(args[1].Item1, args[1].Item2 - args[1].Item1);
                    type = t[args[0].Item1].Text;
                }
                else
                {
                    int depth = 0, k = i + 2;
                    for (; k < close && !(depth == 0 && t[k].Is("AS")); k++)
                        depth += t[k].Is("(") ? 1 : t[k].Is(")") ? -1 : 0;
                    if (k + 1 >= close) continue;
                    expr = t.GetRange(i + 2, k - i - 2);
                    type = t[k + 1].Text;
                }
                var repl = new List<Tok> { new Tok(K.Word, "CAST"), new Tok(K.Op, "(") };
                repl.AddRange(expr);
                repl.AddRange(new[] { new Tok(K.Word, "AS"), new Tok(K.Word, Affinity(type)), new Tok(K.Op, ")") });
                var col = expr.Count > 0 && expr.All(x => x.IsName || x.Is(".")) ? typeOf(expr[expr.Count - 1].Text) : null;
                if (Affinity(type) == "TEXT" && col != null && (col.Name == "decimal" || col.Name == "numeric" || col.Name.Contains("money")))
                    repl = Lexer.Lex($"CASE WHEN {Lexer.Render(expr)} IS NOT NULL THEN printf('%.{col.Scale}f', {Lexer.Render(expr)}) END");
                t.RemoveRange(i, close - i + 1);
                t.InsertRange(i, repl);
            }
        }

        /// <summary>Token ranges [start, end) of the top-level arguments between '(' at open and ')' at close.</summary>
        List<(int, int)> Args(int open, int close)
        {
            var list = new List<(int, int)>();
            int depth = 0, start = open + 1;
            for (int k = open + 1; k < close; k++)
            {
                if (t[k].Is("(")) depth++;
                else if (t[k].Is(")")) depth--;
                else if (depth == 0 && t[k].Is(","))
                {
                    list.Add((start, k));
                    start = k + 1;
                }
            }
            if (close > open + 1) list.Add((start, close));
            return list;
        }

        public static string Affinity(string sqlType)
        {
            string n = sqlType.ToLowerInvariant();
            if (n.Contains("char") || n.Contains("text") || n.Contains("date") || n.Contains("time") || n == "sysname" || n == "xml" || n == "uniqueidentifier") return "TEXT";
            if (n.Contains("int") || n == "bit") return "INTEGER";
            if (n == "float" || n == "real") return "REAL";
            if (n.Contains("binary") || n == "image") return "BLOB";
            return "NUMERIC";
        }

        /// <summary>SELECT [DISTINCT] TOP n ... -> SELECT [DISTINCT] ... LIMIT n, at the end of that SELECT.</summary>
        void Top()
        {
            for (int i = 0; i < t.Count; i++)
            {
                if (!t[i].Is("SELECT")) continue;
                int j = i + 1;
                if (j < t.Count && (t[j].Is("DISTINCT") || t[j].Is("ALL"))) j++;
                if (j + 1 >= t.Count || !t[j].Is("TOP")) continue;
                int countEnd = t[j + 1].Is("(") ? Lexer.Match(t, j + 1) : j + 1;
                var count = t.GetRange(j + 1, countEnd - j);
                t.RemoveRange(j, countEnd - j + 1);
                int k = j, depth = 0;
                for (; k < t.Count; k++)
                {
                    if (t[k].Is("(")) depth++;
                    else if (t[k].Is(")") && depth-- == 0) break;
                    else if (depth == 0 && (t[k].Is("UNION") || t[k].Is("EXCEPT") || t[k].Is("INTERSECT"))) break;
                }
                count.Insert(0, new Tok(K.Word, "LIMIT"));
                t.InsertRange(k, count);
            }
        }

        static readonly string[] ListEnd = { "FROM", "WHERE", "GROUP", "ORDER", "UNION", "EXCEPT", "INTERSECT", "HAVING", "LIMIT", "INTO", ")" };

        /// <summary>'alias' = expr and alias = expr in a select list -> expr AS "alias"; AS 'alias' -> AS "alias".</summary>
        void Aliases()
        {
            for (int i = 0; i < t.Count; i++)
            {
                if (t[i].Is("AS") && i + 1 < t.Count && t[i + 1].Kind == K.Str) t[i + 1] = new Tok(K.Ident, t[i + 1].Text);
                if (!t[i].Is("SELECT")) continue;
                int k = i + 1, depth = 0, itemStart = k;
                for (; k <= t.Count; k++)
                {
                    bool end = k == t.Count || (depth == 0 && ListEnd.Any(w => t[k].Is(w)));
                    if (end || (depth == 0 && t[k].Is(",")))
                    {
                        if (k - itemStart >= 3 && (t[itemStart].Kind == K.Str || t[itemStart].IsName) && t[itemStart + 1].Is("="))
                        {
                            var alias = new Tok(K.Ident, t[itemStart].Text);
                            t.RemoveRange(itemStart, 2);
                            k -= 2;
                            t.Insert(k, new Tok(K.Word, "AS"));
                            t.Insert(k + 1, alias);
                            k += 2;
                        }
                        if (end) break;
                        itemStart = k + 1;
                        continue;
                    }
                    if (t[k].Is("(")) depth++;
                    else if (t[k].Is(")")) depth--;
                }
            }
        }

        static readonly HashSet<string> StringFunctions = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "REPLACE", "LTRIM", "RTRIM", "UPPER", "LOWER", "SUBSTRING", "SUBSTR", "LEFT", "RIGHT", "REPLICATE", "CHAR", "NCHAR",
            "QUOTENAME", "DB_NAME", "OBJECT_NAME", "TRIM", "STUFF", "SPACE",
        };

        /// <summary>'+' between character operands -> '||'.</summary>
        void Concat()
        {
            var plus = new List<int>();
            for (int i = 1; i < t.Count - 1; i++)
                if (t[i].Is("+") && (t[i - 1].Kind != K.Op || t[i - 1].Is(")"))) plus.Add(i);
            var marked = new HashSet<int>();
            foreach (int i in plus)
                if (Stringy(LeftStart(i), i) || Stringy(i + 1, RightEnd(i) + 1)) marked.Add(i);
            // a chain a + b + c is all concatenation once one of its '+' is
            bool changed = true;
            while (changed)
            {
                changed = false;
                foreach (int i in plus)
                {
                    int next = RightEnd(i) + 1;
                    if (plus.Contains(next) && marked.Contains(i) != marked.Contains(next))
                    {
                        marked.Add(i);
                        marked.Add(next);
                        changed = true;
                    }
                }
            }
            foreach (int i in marked) t[i] = new Tok(K.Op, "||");
        }

        int LeftStart(int i)
        {
            int k = i - 1;
            if (t[k].Is(")"))
            {
                int depth = 0;
                for (; k >= 0; k--)
                {
                    if (t[k].Is(")")) depth++;
                    else if (t[k].Is("(") && --depth == 0) break;
                }
                if (k > 0 && t[k - 1].Kind == K.Word) k--;
                return Math.Max(k, 0);
            }
            if (t[k].Is("END")) return Block(k, -1);
            while (k >= 2 && t[k - 1].Is(".") && t[k - 2].IsName) k -= 2;
            return k;
        }

        int RightEnd(int i)
        {
            int k = i + 1;
            if (k >= t.Count) return t.Count - 1;
            if ((t[k].Is("-") || t[k].Is("+")) && k + 1 < t.Count) k++;
            if (t[k].Is("(")) return Lexer.Match(t, k);
            if (t[k].Kind == K.Word && k + 1 < t.Count && t[k + 1].Is("(")) return Lexer.Match(t, k + 1);
            if (t[k].Is("CASE")) return Block(k, 1);
            while (k + 2 < t.Count && t[k + 1].Is(".") && t[k + 2].IsName) k += 2;
            return k;
        }

        /// <summary>The matching END (dir 1) or CASE (dir -1) of a CASE block.</summary>
        int Block(int k, int dir)
        {
            int depth = 0;
            for (; k >= 0 && k < t.Count; k += dir)
            {
                if (t[k].Is("CASE")) depth += dir;
                else if (t[k].Is("END")) depth -= dir;
                if (depth == 0) return k;
            }
            return Math.Max(0, Math.Min(k, t.Count - 1));
        }

        /// <summary>Whether the operand in tokens [s, e) is character data.</summary>
        bool Stringy(int s, int e)
        {
            if (e - s <= 0) return false;
            var a = t[s];
            if (e - s == 1) return a.Kind == K.Str || ((a.IsName || a.Kind == K.Var) && IsChar(a.Text));
            if (a.IsName && t[e - 1].IsName && t.Skip(s).Take(e - s).All(x => x.IsName || x.Is("."))) return IsChar(t[e - 1].Text);
            if (a.Is("CASE")) return t.Skip(s).Take(e - s).Any(x => x.Kind == K.Str);
            bool call = a.Kind == K.Word && t[s + 1].Is("(");
            int open = call ? s + 1 : s;
            if (!t[open].Is("(")) return false;
            if (call && StringFunctions.Contains(a.Text)) return true;
            if (call && a.Is("CAST")) return t[e - 2].Is("TEXT");
            if (call && !(a.Is("IFNULL") || a.Is("COALESCE") || a.Is("NULLIF"))) return false;
            for (int k = open + 1; k < e - 1; k++)
                if (t[k].Is("||")) return true;
            foreach (var (x, y) in Args(open, e - 1))
                if (y > x && RightEnd(x - 1) == y - 1 && Stringy(x, y)) return true;
            return false;
        }

        bool IsChar(string name) => typeOf(name)?.IsChar == true;
    }
}
