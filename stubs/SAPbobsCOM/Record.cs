// Stand-in for the ERP's data API (SAPbobsCOM): what its business objects share. A business object is one row of
// its host table (and rows of its line tables), read by GetByKey, written by Add/Update and deleted by Remove;
// UserFields are the row's U_ columns; Browser walks a recordset, loading the object at each of its keys.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Xml.Linq;
using Mono.Data.Sqlite;

namespace SAPbobsCOM
{
    internal class Row : Dictionary<string, object>
    {
        public Row() : base(StringComparer.OrdinalIgnoreCase) { }
        public Row(IDictionary<string, object> d) : base(d, StringComparer.OrdinalIgnoreCase) { }
    }

    /// <summary>Typed access to the values of one row of a table.</summary>
    public abstract class RowAccess
    {
        internal Company Company;
        internal string Table;
        internal abstract Row Current { get; }

        internal object Raw(string col) => Current.TryGetValue(col, out var v) ? v : null;
        internal void Put(string col, object v) => Current[col] = v;
        internal string S(string c) => (string)Db.Typed(Raw(c), 'S');
        internal int I(string c) => (int)Db.Typed(Raw(c), 'I');
        internal double N(string c) => (double)Db.Typed(Raw(c), 'N');
        internal DateTime D(string c) => (DateTime)Db.Typed(Raw(c), 'D');
        internal BoYesNoEnum YN(string c) => S(c) == "Y" ? BoYesNoEnum.tYES : BoYesNoEnum.tNO;
        internal void PutYN(string c, BoYesNoEnum v) => Put(c, v == BoYesNoEnum.tYES ? "Y" : "N");
        internal static T FromCode<T>(string code, string codes) => (T)System.Enum.ToObject(typeof(T), Math.Max(0, codes.IndexOf(code.Length > 0 ? code[0] : '?')));
        internal static string ToCode(object e, string codes) => codes[Convert.ToInt32(e)].ToString();

        internal char Kind(string col) => Company.Db.ColumnKind(Table, col) is char k && k != '?' ? k : 'S';

        /// <summary>The row's U_ columns; a field the table has but the row was not given reads as its default.</summary>
        public UserFields UserFields => new UserFields(new Fields(
            Company.Db.ColumnNames(Table).Where(c => c.StartsWith("U_", StringComparison.OrdinalIgnoreCase)).Select(UserField).ToList(),
            name => Company.Db.ColumnExists(Table, name) ? UserField(name) : null));

        Field UserField(string col) => new Field(col, Kind(col), () => Raw(col), v => Put(col, v));
    }

    public class UserFields
    {
        internal UserFields(Fields f) { Fields = f; }
        public Fields Fields { get; }
    }

    /// <summary>A business object: a row of Table with Keys, and its line collections.</summary>
    public abstract partial class BusinessObject : RowAccess
    {
        internal Row row = new Row();
        internal string[] Keys;
        internal override Row Current => row;
        internal readonly List<LineSet> Children = new List<LineSet>();

        internal BusinessObject(Company company, string table, params string[] keys) { Company = company; Table = table; Keys = keys; }

        internal Db Db => Company.Db;

        /// <summary>Loads the row with these key values; false (error -2028) when there is none.</summary>
        public virtual bool GetByKey(params object[] keys)
        {
            Company.ClearError();
            var t = Db.Query("SELECT * FROM \"" + Table + "\" WHERE " + Where(), keys);
            if (t.Rows.Count == 0) { Company.SetError(-2028, "No matching records found (ODBC -2028)"); return false; }
            Load(t, 0);
            return true;
        }

        internal void Load(Table t, int i)
        {
            row = new Row();
            for (int k = 0; k < t.Names.Length; k++) row[t.Names[k]] = t.Rows[i][k];
            foreach (var c in Children) c.Load(this);
        }

        internal string Where(int first = 0) => string.Join(" AND ", Keys.Select((k, i) => "\"" + k + "\" = @p" + (i + first)));
        internal object[] KeyValues => Keys.Select(k => Raw(k)).ToArray();

        /// <summary>Runs a write, reporting a failure as the data API does: its code as the result, and the last error set.</summary>
        internal int Try(Action write)
        {
            Company.ClearError();
            try
            {
                Db.Exec("SAVEPOINT sbo_write");
                write();
                Db.Exec("RELEASE sbo_write");
                return 0;
            }
            catch (Exception ex)
            {
                Db.Exec("ROLLBACK TO sbo_write"); Db.Exec("RELEASE sbo_write");
                if (ex is DataApiException d) return Company.SetError(d.Code, d.Message);
                if (ex is SqliteException s && s.Message.Contains("UNIQUE"))
                    return Company.SetError(-2035, "This entry already exists in the following tables (" + Table + ")");
                return Company.SetError(-10, ex.Message);
            }
        }

        /// <summary>Fills the keys a new row gets from the database (numbering), before it is inserted.</summary>
        internal virtual void Numbering() { }

        public virtual int Add() => Try(() =>
        {
            Numbering();
            Stamp();
            Insert(Db, Table, row);
            foreach (var c in Children) c.Save(this);
            Company.NewObjectKey = string.Join("\t", KeyValues.Select(Convert.ToString));
            Notify("A");
        });

        public virtual int Update() => Try(() =>
        {
            var cols = row.Keys.Where(c => Db.ColumnExists(Table, c) && !Keys.Contains(c, StringComparer.OrdinalIgnoreCase)).ToList();
            if (cols.Count > 0)
                Db.Exec("UPDATE \"" + Table + "\" SET " + string.Join(", ", cols.Select((c, i) => "\"" + c + "\" = @p" + (i + Keys.Length))) + " WHERE " + Where(),
                        KeyValues.Concat(cols.Select(c => row[c])).ToArray());
            foreach (var c in Children) c.Save(this);
            Notify("U");
        });

        public virtual int Remove() => Try(() =>
        {
            foreach (var c in Children) c.Delete(this);
            if (Db.Exec("DELETE FROM \"" + Table + "\" WHERE " + Where(), KeyValues) == 0) throw new DataApiException(-2028, "No matching records found (ODBC -2028)");
        });

        internal static void Insert(Db db, string table, Row r)
        {
            var cols = r.Keys.Where(c => db.ColumnExists(table, c)).ToList();
            db.Exec("INSERT INTO \"" + table + "\" (" + string.Join(", ", cols.Select(c => "\"" + c + "\"")) + ") VALUES (" +
                    string.Join(", ", cols.Select((c, i) => "@p" + i)) + ")", cols.Select(c => r[c]).ToArray());
        }

        DataBrowser browser;
        public DataBrowser Browser => browser ?? (browser = new DataBrowser(this));
    }

    internal class DataApiException : Exception
    {
        public readonly int Code;
        public DataApiException(int code, string message) : base(message) { Code = code; }
    }

    /// <summary>The lines of a business object: rows of a line table that point at the object's keys.</summary>
    public abstract class LineSet : RowAccess, IEnumerable
    {
        internal List<Row> rows = new List<Row> { new Row() };
        internal int current;
        readonly string[] links;   // line-table columns holding the parent's keys, in the parent's key order
        readonly string lineNum;   // line-table column numbering the lines, or null
        internal override Row Current => rows[current];

        internal LineSet(BusinessObject parent, string table, string lineNum, params string[] links)
        {
            Company = parent.Company; Table = table; this.lineNum = lineNum; this.links = links;
            parent.Children.Add(this);
        }

        public int Count => rows.Count;
        public void SetCurrentLine(int LineNum)
        {
            if (LineNum < 0 || LineNum >= rows.Count) throw new System.Runtime.InteropServices.COMException("SetCurrentLine - Invalid row", -1);
            current = LineNum;
        }
        /// <summary>Appends an empty line and makes it the current one; empty lines are not saved.</summary>
        public void Add() { rows.Add(new Row()); current = rows.Count - 1; }
        public void Delete() { rows.RemoveAt(current); if (rows.Count == 0) rows.Add(new Row()); current = Math.Min(current, rows.Count - 1); }
        public IEnumerator GetEnumerator() { for (int i = 0; i < rows.Count; i++) { current = i; yield return this; } }

        internal virtual void Load(BusinessObject parent)
        {
            var t = Company.Db.Query("SELECT * FROM \"" + Table + "\" WHERE " + string.Join(" AND ", links.Select((l, i) => "\"" + l + "\" = @p" + i)) +
                                     (lineNum == null ? "" : " ORDER BY \"" + lineNum + "\""), parent.KeyValues);
            rows = t.Rows.Select(r => { var x = new Row(); for (int k = 0; k < t.Names.Length; k++) x[t.Names[k]] = r[k]; return x; }).ToList();
            if (rows.Count == 0) rows.Add(new Row());
            current = 0;
        }

        internal virtual void Delete(BusinessObject parent) =>
            Company.Db.Exec("DELETE FROM \"" + Table + "\" WHERE " + string.Join(" AND ", links.Select((l, i) => "\"" + l + "\" = @p" + i)), parent.KeyValues);

        internal virtual void Save(BusinessObject parent)
        {
            Delete(parent);
            int n = 0;
            foreach (var r in rows.Where(r => r.Keys.Any(k => r[k] != null && !links.Contains(k, StringComparer.OrdinalIgnoreCase) && !string.Equals(k, lineNum, StringComparison.OrdinalIgnoreCase))))
            {
                for (int i = 0; i < links.Length; i++) r[links[i]] = parent.KeyValues[i];
                if (lineNum != null) r[lineNum] = n++;
                Fill(parent, r);
                BusinessObject.Insert(Company.Db, Table, r);
            }
        }

        /// <summary>Values a saved line takes from its parent.</summary>
        internal virtual void Fill(BusinessObject parent, Row r) { }
    }

    public class DataBrowser
    {
        readonly BusinessObject owner;
        Recordset rs;
        int pos;
        internal DataBrowser(BusinessObject owner) { this.owner = owner; }

        /// <summary>Links a recordset: the object is loaded at the keys of its first row, then of each row MoveNext reaches.</summary>
        public Recordset Recordset { set { rs = value; pos = 0; LoadCurrent(); } }
        public int RecordCount => rs?.RecordCount ?? 0;
        public bool EoF => rs == null || pos >= rs.RecordCount;
        public void MoveNext() { if (pos < RecordCount) pos++; LoadCurrent(); }
        public void MoveFirst() { pos = 0; LoadCurrent(); }

        void LoadCurrent()
        {
            if (rs == null || pos >= rs.RecordCount) return;
            var t = rs.table;
            var keys = owner.Keys.Select(k => t.Index(k)).ToList();
            if (keys.Any(i => i < 0)) throw new System.Runtime.InteropServices.COMException("Browser - The recordset lacks the key field " + string.Join(", ", owner.Keys), -1);
            owner.GetByKey(keys.Select(i => t.Rows[pos][i]).ToArray());
        }

        /// <summary>Loads the object from a key in the UI's XML form, e.g. &lt;DocumentParams&gt;&lt;DocEntry&gt;12&lt;/DocEntry&gt;&lt;/DocumentParams&gt;.</summary>
        public bool GetByKeys(string XMLKeys) =>
            owner.GetByKey(XDocument.Parse(XMLKeys).Root.Elements().Select(e => (object)e.Value).ToArray());
    }
}
