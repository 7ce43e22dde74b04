// Stand-in for the ERP's data API (SAPbobsCOM): the one place that bridges the SQL Server and HANA forms the
// add-on sends to what SQLite runs. SQLite already takes "quoted" and [bracketed] names. Bridged here:
//   N'..'                          -> '..'
//   "name"                         -> [name], so that an unknown name is an error and not a string
//   SELECT TOP n / TOP (n)         -> LIMIT n at the end of that SELECT
//   CONVERT(VARCHAR, x, 120)       -> SBO_CONVERT120(x), giving 'yyyy-mm-dd hh:mi:ss'
//   JOIN a JOIN b ON x ON y        -> JOIN (a JOIN b ON x) ON y (SQL Server's nested join, which SQLite lacks)
//   [dbo].x                        -> x
//   msdb.dbo.backupset             -> SBO_MSDB_BACKUPSET, a table of schema.sql (tests and runs seed it)
//   sys.objects, OBJECT_ID(N'x')   -> SBO_OBJECTS, a view of schema.sql over sqlite_master and SBO_PROCEDURES; 'x'
//   YEAR, MONTH, DAY, CONCAT       -> functions registered on every connection
//   CREATE / DROP PROCEDURE        -> the text is kept in / removed from SBO_PROCEDURES
//   ALTER PROCEDURE                -> as CREATE, for a procedure that exists (SQL Server's way to replace one)
//   EXEC name a, b / CALL name(a, b) -> the procedure's plain statements run with @p / :p bound to the arguments
//   SELECT .. UNION .. ORDER BY x  -> SELECT * FROM (SELECT .. UNION ..) ORDER BY x, x naming the union's columns
// It also splits a script into its statements and tells the kind of a computed column from its expression.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using Mono.Data.Sqlite;

namespace SAPbobsCOM
{
    internal static class Dialect
    {
        // ---- tokens ----

        internal struct Tok
        {
            public string Text; public char Type; // w word, n number, s 'string', q "name"/[name], p punctuation, b blank
            public bool Is(string w) => (Type == 'w' || Type == 'p') && string.Equals(Text, w, StringComparison.OrdinalIgnoreCase);
            public override string ToString() => Text;
        }

        internal static List<Tok> Lex(string sql)
        {
            var res = new List<Tok>();
            int i = 0;
            while (i < sql.Length)
            {
                char c = sql[i]; int j = i + 1; char type;
                if (char.IsWhiteSpace(c)) { while (j < sql.Length && char.IsWhiteSpace(sql[j])) j++; type = 'b'; }
                else if (c == '-' && j < sql.Length && sql[j] == '-') { while (j < sql.Length && sql[j] != '\n') j++; type = 'b'; }
                else if (c == '/' && j < sql.Length && sql[j] == '*') { j = sql.IndexOf("*/", j + 1, StringComparison.Ordinal); j = j < 0 ? sql.Length : j + 2; type = 'b'; }
                else if (c == '\'' || c == '"' || c == '[')
                {
                    char close = c == '[' ? ']' : c;
                    while (j < sql.Length && !(sql[j] == close && !(c != '[' && j + 1 < sql.Length && sql[j + 1] == close))) j += sql[j] == close ? 2 : 1;
                    j = Math.Min(j + 1, sql.Length); type = c == '\'' ? 's' : 'q';
                }
                else if (char.IsLetter(c) || c == '_' || c == '@' || c == '#' || c == '$') { while (j < sql.Length && (char.IsLetterOrDigit(sql[j]) || sql[j] == '_' || sql[j] == '@' || sql[j] == '#' || sql[j] == '$')) j++; type = 'w'; }
                else if (char.IsDigit(c)) { while (j < sql.Length && (char.IsDigit(sql[j]) || sql[j] == '.')) j++; type = 'n'; }
                else if (c == ':' && j < sql.Length && char.IsLetter(sql[j])) { while (j < sql.Length && (char.IsLetterOrDigit(sql[j]) || sql[j] == '_')) j++; type = 'w'; }
                else type = 'p';
                res.Add(new Tok { Text = sql.Substring(i, j - i), Type = type });
                i = j;
            }
            return res;
        }

        static string Join(IEnumerable<Tok> toks) => string.Concat(toks.Select(t => t.Text));

        static string Unquote(string name) => name.Length > 1 && (name[0] == '"' || name[0] == '[') ? name.Substring(1, name.Length - 2) : name;

        /// <summary>The statements of a script, split at the semicolons outside strings and names.</summary>
        internal static IEnumerable<string> Statements(string sql)
        {
            var cur = new List<Tok>();
            foreach (var t in Lex(sql))
            {
                if (t.Text == ";" ) { if (cur.Any(x => x.Type != 'b')) yield return Join(cur); cur.Clear(); }
                else cur.Add(t);
            }
            if (cur.Any(x => x.Type != 'b')) yield return Join(cur);
        }

        static List<Tok> Solid(List<Tok> toks) => toks.Where(t => t.Type != 'b').ToList();

        // ---- the plain forms ----

        internal static string Translate(string sql)
        {
            var t = NestedJoins(Lex(sql));
            var o = new List<Tok>();
            for (int i = 0; i < t.Count; i++)
            {
                var k = t[i];
                if (k.Type == 'w' && k.Text.Equals("N", StringComparison.OrdinalIgnoreCase) && i + 1 < t.Count && t[i + 1].Type == 's') continue;
                // "name" is always a name, as in SQL Server and HANA; SQLite would read an unknown one as a string.
                if (k.Type == 'q' && k.Text[0] == '"') k.Text = "[" + Unquote(k.Text).Replace("\"\"", "\"") + "]";
                if (Word(t, i, "msdb") && Dotted(t, i, 3, out int end1)) { o.Add(new Tok { Text = "SBO_MSDB_" + Unquote(t[end1].Text).ToUpperInvariant(), Type = 'w' }); i = end1; continue; }
                if (Word(t, i, "sys") && i + 2 < t.Count && t[i + 1].Text == "." && Word(t, i + 2, "objects")) { o.Add(new Tok { Text = "SBO_OBJECTS", Type = 'w' }); i += 2; continue; }
                if ((Word(t, i, "dbo") || Word(t, i, "[dbo]")) && i + 1 < t.Count && t[i + 1].Text == ".") { i += 1; continue; }
                // OBJECT_ID(..) becomes a string literal holding the last dotted part of its name,
                // where SQL Server gives an integer object id or NULL. CONVERT keeps only its
                // second argument, so whatever target type or style is passed, the result is
                // SBO_CONVERT120's 'yyyy-mm-dd hh:mi:ss' text, unlike SQL Server, which honours
                // both.
                if (Word(t, i, "OBJECT_ID") || Word(t, i, "CONVERT"))
                {
                    var args = Args(t, i + 1, out int close);
                    if (args != null)
                    {
                        if (Word(t, i, "OBJECT_ID"))
                        {
                            var name = Translate(Join(args[0])).Trim().Trim('\'');
                            o.Add(new Tok { Text = "'" + Unquote(name.Split('.').Last()) + "'", Type = 's' });
                        }
                        else o.Add(new Tok { Text = "SBO_CONVERT120(" + Translate(Join(args[1])) + ")", Type = 'w' });
                        i = close; continue;
                    }
                }
                // The LIMIT goes before the ')' that closes this level, or at the end of the
                // statement. At the top of a UNION it therefore bounds the whole union, while SQL
                // Server's TOP bounds only its own SELECT. TOP (n) takes only the first token
                // inside the brackets.
                if (Word(t, i, "TOP"))
                {
                    int j = Next(t, i), n = j;
                    string count = null;
                    if (j < t.Count && t[j].Type == 'n') count = t[j].Text;
                    else if (j < t.Count && t[j].Text == "(") { n = Next(t, j); count = t[n].Text; n = Next(t, n); }
                    if (count != null)
                    {
                        // Find where this SELECT ends: the ')' closing its level, or the end.
                        int depth = 0, e = n + 1;
                        for (; e < t.Count; e++)
                        {
                            if (t[e].Text == "(") depth++;
                            else if (t[e].Text == ")") { if (depth == 0) break; depth--; }
                        }
                        t.Insert(e, new Tok { Text = " LIMIT " + count + " ", Type = 'w' });
                        i = n; continue;
                    }
                }
                o.Add(k);
            }
            return UnionOrder(o);
        }

        /// <summary>SELECT .. UNION .. ORDER BY x: the union becomes a subquery, so that x names its columns as in SQL Server
        /// (SQLite would look x up in the first SELECT's tables, where it may be ambiguous).</summary>
        static string UnionOrder(List<Tok> o)
        {
            int depth = 0, union = -1, order = -1;
            for (int i = 0; i < o.Count; i++)
            {
                if (o[i].Text == "(") depth++;
                else if (o[i].Text == ")") depth--;
                else if (depth == 0 && o[i].Is("UNION")) union = i;
                else if (depth == 0 && union >= 0 && o[i].Is("ORDER") && Word(o, Next(o, i), "BY")) order = i;
            }
            var first = o.FirstOrDefault(x => x.Type != 'b');
            if (order < 0 || !first.Is("SELECT")) return Join(o);
            return "SELECT * FROM (" + Join(o.Take(order)) + ") " + Join(o.Skip(order));
        }

        /// <summary>Wraps the joined tables of a JOIN that another JOIN follows before its own ON in parentheses.</summary>
        static List<Tok> NestedJoins(List<Tok> t)
        {
            for (int i = 0; i < t.Count; i++)
            {
                if (!t[i].Is("JOIN") || (i > 1 && t[i - 2].Is("CROSS"))) continue;
                int pending = 0, close = -1;
                bool nested = false;
                for (int j = i + 1, depth = 0; j < t.Count && close < 0; j++)
                {
                    if (t[j].Text == "(") depth++;
                    else if (t[j].Text == ")") { if (depth-- == 0) break; }
                    else if (depth > 0) continue;
                    else if (t[j].Is("JOIN")) { pending++; nested = true; }
                    else if (t[j].Is("ON")) { if (pending > 0) pending--; else if (nested) close = j; else break; }
                    else if (t[j].Is("WHERE") || t[j].Is("GROUP") || t[j].Is("ORDER") || t[j].Is("UNION")) break;
                }
                if (close < 0) continue;
                t.Insert(close, new Tok { Text = ")", Type = 'p' });
                t.Insert(i + 1, new Tok { Text = "(", Type = 'p' });
            }
            return t;
        }

        static bool Word(List<Tok> t, int i, string w) => i < t.Count && (t[i].Is(w) || (t[i].Type == 'q' && string.Equals(t[i].Text, w, StringComparison.OrdinalIgnoreCase)));
        static int Next(List<Tok> t, int i) { i++; while (i < t.Count && t[i].Type == 'b') i++; return i; }

        static bool Dotted(List<Tok> t, int i, int parts, out int end)
        {
            end = i;
            for (int p = 1; p < parts; p++)
            {
                if (end + 2 >= t.Count || t[end + 1].Text != ".") return false;
                end += 2;
            }
            return true;
        }

        /// <summary>The comma-separated arguments of the call whose '(' is at or after i, and the index of its ')'.</summary>
        static List<List<Tok>> Args(List<Tok> t, int i, out int close)
        {
            close = -1;
            while (i < t.Count && t[i].Type == 'b') i++;
            if (i >= t.Count || t[i].Text != "(") return null;
            var res = new List<List<Tok>> { new List<Tok>() };
            int depth = 0;
            for (int j = i + 1; j < t.Count; j++)
            {
                var s = t[j].Text;
                if (s == "(") depth++;
                if (s == ")") { if (depth == 0) { close = j; return res; } depth--; }
                if (s == "," && depth == 0) { res.Add(new List<Tok>()); continue; }
                res.Last().Add(t[j]);
            }
            return null;
        }

        // ---- procedures ----

        /// <summary>Runs CREATE/ALTER/DROP PROCEDURE, EXEC and CALL; returns false for any other statement.</summary>
        internal static bool Procedure(Db db, string sql, Func<string, Table> run, out Table result)
        {
            result = null;
            var t = Solid(Lex(sql));
            if (t.Count < 2) return false;
            if ((t[0].Is("CREATE") || t[0].Is("ALTER")) && (t[1].Is("PROCEDURE") || t[1].Is("PROC")))
            {
                int i = 2;
                var name = ProcName(t, ref i);
                if (t[0].Is("ALTER") && db.Query("SELECT Name FROM SBO_PROCEDURES WHERE Name = @p0", name).Rows.Count == 0)
                    throw new SqliteException("Cannot alter the procedure '" + name + "', because it does not exist.");
                var pars = new List<string>();
                int asAt = t.FindIndex(i, x => x.Is("AS"));
                for (int k = i; k < asAt; k++)
                {
                    if (t[k].Text.StartsWith("@")) pars.Add(t[k].Text.Substring(1));
                    else if ((t[k].Is("IN") || t[k].Is("OUT") || t[k].Is("INOUT")) && k + 1 < asAt) pars.Add(t[k + 1].Text);
                }
                var all = Lex(sql);
                int seen = -1, at = 0;
                for (; at < all.Count; at++) if (all[at].Type != 'b' && ++seen == asAt) break;
                var body = Join(all.Skip(at + 1)).Trim();
                if (body.StartsWith("BEGIN", StringComparison.OrdinalIgnoreCase) && body.EndsWith("END", StringComparison.OrdinalIgnoreCase))
                    body = body.Substring(5, body.Length - 8);
                // CREATE on a name that already exists silently replaces that procedure, where SQL
                // Server and HANA refuse with an error.
                db.Exec("DELETE FROM SBO_PROCEDURES WHERE Name = @p0", name);
                db.Exec("INSERT INTO SBO_PROCEDURES (Name, Params, Body) VALUES (@p0, @p1, @p2)", name, string.Join(",", pars), body);
                return true;
            }
            if (t[0].Is("DROP") && (t[1].Is("PROCEDURE") || t[1].Is("PROC")))
            {
                int i = 2;
                var name = ProcName(t, ref i);
                if (db.Exec("DELETE FROM SBO_PROCEDURES WHERE Name = @p0", name) == 0)
                    throw new SqliteException("Cannot drop the procedure '" + name + "', because it does not exist.");
                return true;
            }
            if (t[0].Is("EXEC") || t[0].Is("EXECUTE") || t[0].Is("CALL"))
            {
                int i = 1;
                var name = ProcName(t, ref i);
                var rest = Lex(Join(t.Skip(i).Select(x => new Tok { Text = x.Text + " ", Type = x.Type })));
                List<List<Tok>> args;
                if (t[0].Is("CALL")) args = Args(rest, 0, out _) ?? new List<List<Tok>>();
                else
                {
                    args = new List<List<Tok>> { new List<Tok>() };
                    foreach (var x in rest) if (x.Text == ",") args.Add(new List<Tok>()); else args.Last().Add(x);
                    if (args.Count == 1 && args[0].All(x => x.Type == 'b')) args.Clear();
                }
                var proc = db.Query("SELECT Params, Body FROM SBO_PROCEDURES WHERE Name = @p0", name);
                if (proc.Rows.Count == 0) throw new SqliteException("Could not find stored procedure '" + name + "'.");
                var pars = ((string)proc.Rows[0][0]).Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                var values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                for (int k = 0; k < pars.Length; k++)
                {
                    var a = k < args.Count ? Join(args[k]).Trim() : "NULL";
                    // Arguments reach parameters by position only. An EXEC argument written as
                    // @name = value is not matched by name as SQL Server does, but is spliced in
                    // as text. Missing arguments become NULL and extra ones are dropped. Each
                    // value is pasted into the statement text in parentheses rather than bound as
                    // a parameter.
                    values[pars[k]] = a == "?" || a == "" ? "NULL" : "(" + Translate(a) + ")";
                }
                foreach (var stmt in Statements((string)proc.Rows[0][1]))
                {
                    if (Solid(Lex(stmt)).Take(2).Select(x => x.Text.ToUpperInvariant()).SequenceEqual(new[] { "SET", "NOCOUNT" })) continue;
                    var bound = Lex(stmt).Select(x => x.Type == 'w' && (x.Text.StartsWith("@") || x.Text.StartsWith(":")) && values.TryGetValue(x.Text.Substring(1), out var v) ? v : x.Text);
                    var r = run(string.Concat(bound));
                    if (r != null) result = r;
                }
                return true;
            }
            return false;
        }

        static string ProcName(List<Tok> t, ref int i)
        {
            var name = Unquote(t[i].Text);
            while (i + 2 < t.Count && t[i + 1].Text == ".") { i += 2; name = Unquote(t[i].Text); }
            i++;
            return name;
        }

        // ---- kinds of computed columns ----

        /// <summary>The items of the outermost select list, or null when the statement is no SELECT.</summary>
        internal static List<List<Tok>> SelectItems(string sql)
        {
            var t = Solid(Lex(sql));
            int depth = 0, start = -1;
            var items = new List<List<Tok>>();
            for (int i = 0; i < t.Count; i++)
            {
                var s = t[i].Text;
                if (s == "(") depth++;
                else if (s == ")") depth--;
                if (depth != 0 || (s == "(" || s == ")")) { if (start >= 0 && (depth > 0 || s == ")")) items.Last().Add(t[i]); continue; }
                if (start < 0) { if (t[i].Is("SELECT")) { start = i; items.Add(new List<Tok>()); if (i + 1 < t.Count && t[i + 1].Is("DISTINCT")) i++; } continue; }
                if (t[i].Is("FROM") || t[i].Is("UNION") || t[i].Is("LIMIT") || t[i].Is("ORDER")) break;
                if (s == ",") items.Add(new List<Tok>()); else items.Last().Add(t[i]);
            }
            return start < 0 || items.Any(x => x.Count == 0 || x.Last().Text == "*") ? null : items;
        }

        internal static char ExprKind(List<Tok> e, Db db)
        {
            if (e.Count == 0) return '?';
            var f = e[0];
            if (f.Type == 's') return 'S';
            if (f.Type == 'n' && e.Count <= 3) return f.Text.Contains(".") ? 'N' : 'I';
            if (f.Text == "-" && e.Count > 1) return ExprKind(e.Skip(1).ToList(), db);
            if (f.Type == 'w' && e.Count > 1 && e[1].Text == "(")
            {
                var fn = f.Text.ToUpperInvariant();
                var args = Args(e, 1, out _);
                switch (fn)
                {
                    case "COUNT": case "YEAR": case "MONTH": case "DAY": case "ROW_NUMBER": return 'I';
                    case "SUM": case "AVG": case "TOTAL": case "ABS": case "ROUND": return 'N';
                    case "MAX": case "MIN": case "COALESCE": case "IFNULL": case "ISNULL": return args == null ? '?' : ExprKind(args[0], db);
                    case "CAST":
                        int a = e.FindIndex(x => x.Is("AS"));
                        return a < 0 || a + 1 >= e.Count ? '?' : Db.KindOf(e[a + 1].Text);
                    default: return 'S';
                }
            }
            if (f.Is("CASE"))
            {
                int th = e.FindIndex(x => x.Is("THEN"));
                return th < 0 ? '?' : ExprKind(e.Skip(th + 1).ToList(), db);
            }
            if (f.Type == 'w' || f.Type == 'q')
            {
                int i = 0;
                while (i + 2 < e.Count && e[i + 1].Text == ".") i += 2;
                if (i + 1 < e.Count && !(e[i + 1].Is("AS") || e[i + 1].Type == 'w' || e[i + 1].Type == 'q')) return e.Any(x => x.Text == "+" || x.Text == "-" || x.Text == "*" || x.Text == "/") ? 'N' : '?';
                return db.NameKind(Unquote(e[i].Text));
            }
            if (f.Text == "(") return ExprKind(e.Skip(1).ToList(), db);
            return '?';
        }

        // ---- functions SQLite lacks ----

        internal static void RegisterFunctions()
        {
            SqliteFunction.RegisterFunction(typeof(YearFn));
            SqliteFunction.RegisterFunction(typeof(MonthFn));
            SqliteFunction.RegisterFunction(typeof(DayFn));
            SqliteFunction.RegisterFunction(typeof(ConcatFn));
            SqliteFunction.RegisterFunction(typeof(Convert120Fn));
        }

        /// <summary>
        /// A value that Db.ParseDate cannot read gives NULL here, where SQL Server's YEAR, MONTH
        /// and DAY raise a conversion error.
        /// </summary>
        static object DatePart(object v, Func<DateTime, int> part) { var d = Db.ParseDate(v); return d.HasValue ? (object)part(d.Value) : null; }

        [SqliteFunction(Name = "YEAR", Arguments = 1, FuncType = FunctionType.Scalar)]
        class YearFn : SqliteFunction { public override object Invoke(object[] a) => DatePart(a[0], d => d.Year); }
        [SqliteFunction(Name = "MONTH", Arguments = 1, FuncType = FunctionType.Scalar)]
        class MonthFn : SqliteFunction { public override object Invoke(object[] a) => DatePart(a[0], d => d.Month); }
        [SqliteFunction(Name = "DAY", Arguments = 1, FuncType = FunctionType.Scalar)]
        class DayFn : SqliteFunction { public override object Invoke(object[] a) => DatePart(a[0], d => d.Day); }
        [SqliteFunction(Name = "CONCAT", Arguments = -1, FuncType = FunctionType.Scalar)]
        class ConcatFn : SqliteFunction
        {
            public override object Invoke(object[] a) => string.Concat(a.Select(x => x is DBNull ? "" : Convert.ToString(x, CultureInfo.InvariantCulture)));
        }
        [SqliteFunction(Name = "SBO_CONVERT120", Arguments = 1, FuncType = FunctionType.Scalar)]
        class Convert120Fn : SqliteFunction
        {
            /// <summary>
            /// An unreadable date gives NULL here, where SQL Server's CONVERT with style 120 raises
            /// a conversion error for a string it cannot read as a date.
            /// </summary>
            public override object Invoke(object[] a) { var d = Db.ParseDate(a[0]); return d.HasValue ? (object)d.Value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) : null; }
        }
    }
}
