// Stand-in for the ERP's Service Layer: the part of OData's $filter that the add-on's query builder writes, turned into
// SQL on the object's table with the values as parameters: comparisons (eq ne gt ge lt le), contains/startswith/endswith,
// and/or, parentheses; literals 'text' (quotes doubled), numbers, true/false and null.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using SAPbobsCOM;

namespace ServiceLayer
{
    internal sealed class Filter
    {
        static readonly Regex Token = new Regex(@"\G\s*('(?:[^']|'')*'|-?\d+(?:\.\d+)?(?:[eE][+-]?\d+)?|[A-Za-z_$][\w$]*|[(),])");
        static readonly Dictionary<string, string> Operators = new Dictionary<string, string>
            { ["eq"] = "=", ["ne"] = "<>", ["gt"] = ">", ["ge"] = ">=", ["lt"] = "<", ["le"] = "<=" };
        /// <summary>
        /// A % or _ inside the text acts as a LIKE wildcard in this stub, whereas OData's contains,
        /// startswith and endswith match the given text literally.
        /// </summary>
        static readonly Dictionary<string, string> Functions = new Dictionary<string, string>
            { ["contains"] = "'%' || {0} || '%'", ["startswith"] = "{0} || '%'", ["endswith"] = "'%' || {0}" };

        readonly Db db;
        readonly string table;
        readonly List<object> args;
        readonly List<string> tokens = new List<string>();
        int pos;

        public Filter(Db db, string table, string text, List<object> args)
        {
            this.db = db;
            this.table = table;
            this.args = args;
            int at = 0;
            for (var m = Token.Match(text); m.Success; m = m.NextMatch()) { tokens.Add(m.Groups[1].Value); at = m.Index + m.Length; }
            if (text.Substring(at).Trim() != "") throw new FormatException("Invalid $filter near: " + text.Substring(at));
        }

        /// <summary>A column of the table, quoted; another name is refused as the host does.</summary>
        public static string Column(Db db, string table, string name) =>
            db.ColumnExists(table, name) ? "\"" + name + "\"" : throw new FormatException("Property '" + name + "' of '" + table + "' is invalid.");

        public string Sql()
        {
            var sql = Or();
            if (pos < tokens.Count) throw new FormatException("Invalid $filter near: " + tokens[pos]);
            return sql;
        }

        string Or() { var s = And(); while (Peek("or")) { pos++; s += " OR " + And(); } return s; }
        string And() { var s = Term(); while (Peek("and")) { pos++; s += " AND " + Term(); } return s; }

        string Term()
        {
            if (Peek("(")) { pos++; var s = Or(); Expect(")"); return "(" + s + ")"; }
            var name = Next();
            if (Functions.TryGetValue(name, out var pattern))
            {
                Expect("(");
                var column = Column(db, table, Next());
                Expect(",");
                var text = Literal();
                Expect(")");
                return column + " LIKE " + string.Format(pattern, Parameter(text));
            }
            var col = Column(db, table, name);
            var op = Next();
            if (!Operators.TryGetValue(op, out var sqlOp)) throw new FormatException("Invalid operator in $filter: " + op);
            var value = Literal();
            if (value == null && (op == "eq" || op == "ne")) return col + (op == "eq" ? " IS NULL" : " IS NOT NULL");
            return col + " " + sqlOp + " " + Parameter(value);
        }

        object Literal()
        {
            var t = Next();
            if (t.StartsWith("'")) return t.Substring(1, t.Length - 2).Replace("''", "'");
            switch (t)
            {
                case "null": return null;
                case "true": return 1;
                case "false": return 0;
            }
            if (long.TryParse(t, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out var l)) return l;
            if (double.TryParse(t, NumberStyles.Float, CultureInfo.InvariantCulture, out var d)) return d;
            throw new FormatException("Invalid literal in $filter: " + t);
        }

        string Parameter(object value) { args.Add(value); return "@p" + (args.Count - 1); }
        bool Peek(string t) => pos < tokens.Count && tokens[pos] == t;
        string Next() => pos < tokens.Count ? tokens[pos++] : throw new FormatException("Incomplete $filter.");
        void Expect(string t) { if (Next() != t) throw new FormatException("Invalid $filter: '" + t + "' expected."); }
    }
}
