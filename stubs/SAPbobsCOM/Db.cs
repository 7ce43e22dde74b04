// Stand-in for the ERP's data API (SAPbobsCOM): one company database in SQLite, with the typed values the
// data API hands out (string, Integer, Double, Date) and the host's defaults for NULL ("", 0, 30/12/1899).
// Dates are stored as yyyyMMdd integers, so that the add-on's 'yyyyMMdd' literals compare with them.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Mono.Data.Sqlite;

namespace SAPbobsCOM
{
    /// <summary>A query result: column names, the kind of each column (S string, I integer, N number, D date) and the rows.</summary>
    internal sealed class Table
    {
        public string[] Names;
        public char[] Kinds;
        public List<object[]> Rows = new List<object[]>();
        public int Index(string name) => Array.FindIndex(Names, n => string.Equals(n, name, StringComparison.OrdinalIgnoreCase));
    }

    internal sealed class Db
    {
        public static readonly DateTime NullDate = new DateTime(1899, 12, 30);
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        readonly SqliteConnection conn;
        Dictionary<string, Dictionary<string, string>> columns;
        public bool InTransaction;

        static Db() { Dialect.RegisterFunctions(); }

        public Db(string file)
        {
            conn = new SqliteConnection("Data Source=" + file);
            conn.Open();
            if (Scalar("SELECT COUNT(*) FROM sqlite_master WHERE name = 'OADM'").ToString() == "0")
                foreach (var s in SchemaStatements()) Exec(s);
        }

        public void Close() => conn.Close();

        static IEnumerable<string> SchemaStatements()
        {
            string text;
            using (var s = typeof(Db).Assembly.GetManifestResourceStream("SAPbobsCOM.schema.sql"))
            using (var r = new StreamReader(s)) text = r.ReadToEnd();
            // "-- each INV RIN ..." repeats every statement up to the next "-- each" once for every name, in place of {T}.
            var blocks = text.Split(new[] { "-- each " }, StringSplitOptions.None);
            foreach (var part in Dialect.Statements(blocks[0])) yield return part;
            foreach (var b in blocks.Skip(1))
            {
                var nl = b.IndexOf('\n');
                var stmts = Dialect.Statements(b.Substring(nl)).ToList();
                foreach (var n in b.Substring(0, nl).Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
                    foreach (var st in stmts) yield return st.Replace("{T}", n);
            }
        }

        SqliteCommand Command(string sql, object[] args)
        {
            var cmd = conn.CreateCommand();
            cmd.CommandText = sql;
            for (int i = 0; i < args.Length; i++) cmd.Parameters.AddWithValue("@p" + i, ToDb(args[i]));
            return cmd;
        }

        public int Exec(string sql, params object[] args)
        {
            if (sql.TrimStart().StartsWith("CREATE", StringComparison.OrdinalIgnoreCase) ||
                sql.TrimStart().StartsWith("ALTER", StringComparison.OrdinalIgnoreCase) ||
                sql.TrimStart().StartsWith("DROP", StringComparison.OrdinalIgnoreCase) ||
                sql.TrimStart().StartsWith("ROLLBACK", StringComparison.OrdinalIgnoreCase)) columns = null;
            using (var cmd = Command(sql, args)) return cmd.ExecuteNonQuery();
        }

        public object Scalar(string sql, params object[] args)
        {
            using (var cmd = Command(sql, args)) return cmd.ExecuteScalar();
        }

        public Table Query(string sql, params object[] args) => Query(sql, true, args);

        /// <summary>A result; with kinds false (reading the schema itself) computed columns keep the kind of their values.</summary>
        Table Query(string sql, bool kinds, object[] args)
        {
            var t = new Table();
            using (var cmd = Command(sql, args))
            using (var r = cmd.ExecuteReader())
            {
                int n = r.FieldCount;
                t.Names = new string[n];
                t.Kinds = new char[n];
                var items = kinds ? Dialect.SelectItems(sql) : null;
                for (int k = 0; k < n; k++)
                {
                    t.Names[k] = r.GetName(k);
                    t.Kinds[k] = KindOf(r.GetDataTypeName(k));
                    if (t.Kinds[k] == '?' && items != null && items.Count == n) t.Kinds[k] = Dialect.ExprKind(items[k], this);
                    if (t.Kinds[k] == '?' && kinds) t.Kinds[k] = NameKind(t.Names[k]);
                }
                while (r.Read())
                {
                    var row = new object[n];
                    for (int k = 0; k < n; k++)
                        row[k] = r.IsDBNull(k) ? null : t.Kinds[k] == 'D' ? ParseDate(Value(r, k)) : Value(r, k);
                    t.Rows.Add(row);
                }
            }
            // A computed column whose kind the SQL does not tell takes it from its values.
            for (int k = 0; k < t.Names.Length; k++)
                if (t.Kinds[k] == '?')
                {
                    var v = t.Rows.Select(x => x[k]).FirstOrDefault(x => x != null);
                    t.Kinds[k] = v is long || v is int ? 'I' : v is double || v is decimal ? 'N' : v is DateTime ? 'D' : 'S';
                }
            return t;
        }

        /// <summary>Runs the add-on's SQL (a statement or a script) through Dialect; the result of the last SELECT, or null.</summary>
        public Table Run(string sql)
        {
            var head = Dialect.Lex(sql).Where(t => t.Type != 'b').Take(2).Select(t => t.Text.ToUpperInvariant()).ToList();
            var stmts = head.Count == 2 && (head[0] == "CREATE" || head[0] == "ALTER") && head[1].StartsWith("PROC") ? new[] { sql } : Dialect.Statements(sql);
            Table last = null;
            foreach (var stmt in stmts)
            {
                if (Dialect.Procedure(this, stmt, Run, out var r)) { last = r ?? last; continue; }
                var s = Dialect.Translate(stmt);
                var first = Dialect.Lex(s).FirstOrDefault(t => t.Type != 'b').Text?.ToUpperInvariant();
                if (first == "SELECT" || first == "WITH" || first == "(") last = Query(s);
                else Exec(s);
            }
            return last;
        }

        // Mono.Data.Sqlite converts by the declared type; a value it cannot convert comes back as its text.
        static object Value(SqliteDataReader r, int k)
        {
            try { return r.GetValue(k); }
            catch (Exception ex) when (ex is FormatException || ex is InvalidCastException) { return r.GetString(k); }
        }

        public void Begin() { Exec("BEGIN"); InTransaction = true; }
        public void End(bool commit) { InTransaction = false; Exec(commit ? "COMMIT" : "ROLLBACK"); }

        // ---- schema knowledge ----

        Dictionary<string, Dictionary<string, string>> Columns()
        {
            if (columns != null) return columns;
            var res = new Dictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);
            foreach (var row in Query("SELECT name FROM sqlite_master WHERE type IN ('table','view')", false, new object[0]).Rows)
            {
                var cols = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                foreach (var c in Query("PRAGMA table_info(\"" + row[0] + "\")", false, new object[0]).Rows) cols[(string)c[1]] = c[2] as string ?? "";
                res[(string)row[0]] = cols;
            }
            return columns = res;
        }

        public bool TableExists(string table) => Columns().ContainsKey(table);
        public bool ColumnExists(string table, string column) => TableExists(table) && Columns()[table].ContainsKey(column);
        public IEnumerable<string> ColumnNames(string table) => TableExists(table) ? Columns()[table].Keys.ToList() : new List<string>();
        public char ColumnKind(string table, string column) => ColumnExists(table, column) ? KindOf(Columns()[table][column]) : '?';

        /// <summary>The kind of the first column of that name in any table, for computed columns such as MAX("RefDate").</summary>
        public char NameKind(string column)
        {
            foreach (var t in Columns().Values)
                if (t.TryGetValue(column, out var decl)) return KindOf(decl);
            return '?';
        }

        public static char KindOf(string decl)
        {
            decl = (decl ?? "").ToUpperInvariant();
            if (decl == "") return '?';
            if (decl.Contains("CHAR") || decl.Contains("TEXT") || decl.Contains("CLOB")) return 'S';
            if (decl.Contains("DATE") || decl.Contains("TIME")) return 'D';
            if (decl.Contains("INT")) return 'I';
            return 'N';
        }

        public int NextNumber(string table, string column, string where = "", params object[] args) =>
            Convert.ToInt32(Scalar("SELECT IFNULL(MAX(\"" + column + "\"), 0) + 1 FROM \"" + table + "\" " + where, args));

        // ---- values ----

        /// <summary>A stored value as the data API gives it for a column of that kind; NULL gives the host's default.</summary>
        public static object Typed(object v, char kind)
        {
            switch (kind)
            {
                case 'S': return v == null ? "" : v is double d ? d.ToString(Inv) : v is decimal m ? m.ToString(Inv) : v.ToString();
                case 'I': return v == null ? 0 : v is string s ? (int.TryParse(s, out var i) ? i : 0) : Convert.ToInt32(v, Inv);
                case 'N': return v == null ? 0d : v is string s2 ? (double.TryParse(s2, NumberStyles.Float, Inv, out var x) ? x : 0d) : Convert.ToDouble(v, Inv);
                case 'D': return v == null ? NullDate : v is DateTime dt ? dt : ParseDate(v) ?? NullDate;
                default: return v is long l && l >= int.MinValue && l <= int.MaxValue ? (object)(int)l : v is decimal dm ? (double)dm : v ?? "";
            }
        }

        public static object ToDb(object v)
        {
            if (v is DateTime d)
                return d.TimeOfDay == TimeSpan.Zero ? long.Parse(d.ToString("yyyyMMdd", Inv)) : long.Parse(d.ToString("yyyyMMddHHmmss", Inv));
            if (v is Enum) return Convert.ToInt32(v);
            return v ?? DBNull.Value;
        }

        public static DateTime? ParseDate(object v)
        {
            if (v == null || v is DBNull) return null;
            if (v is DateTime dt) return dt;
            var s = Convert.ToString(v, Inv).Trim();
            if (s == "") return null;
            if (DateTime.TryParseExact(s, new[] { "yyyyMMdd", "yyyyMMddHHmmss", "yyyyMMdd HH:mm:ss", "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff" },
                                       Inv, DateTimeStyles.None, out var r)) return r;
            return DateTime.TryParse(s, Inv, DateTimeStyles.None, out r) ? r : (DateTime?)null;
        }
    }
}
