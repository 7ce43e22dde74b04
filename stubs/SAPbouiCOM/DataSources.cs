// Stand-in for the ERP client's UI API (SAPbouiCOM): a form's data sources. User data sources hold a value each;
// DB data sources hold rows of their host table, read from the company database of the data API stand-in; a
// DataTable holds typed rows, filled by ExecuteQuery on that database, by SetValue or from its XML.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security;
using System.Text;
using System.Xml.Linq;

namespace SAPbouiCOM
{
    /// <summary>
    /// Stands in for a form's data sources; the Form argument is not kept. A user data source holds
    /// one value, normalized and cut to Length for short text. A DB data source reads its column
    /// names and kinds from the company database when it is made and holds rows as text, with
    /// Offset as the current record. Query loads rows through Conditions.Where, which builds a
    /// parameterized WHERE clause. A DataTable holds typed cells filled by ExecuteQuery, by
    /// SetValue or from its XML. Most changes to its rows and columns raise Changed, but writing
    /// one cell with SetValue does not.
    /// </summary>
    public class DataSources
    {
        internal DataSources(Form f)
        {
            UserDataSources = new UserDataSources();
            DBDataSources = new DBDataSources();
            DataTables = new DataTables();
        }

        public UserDataSources UserDataSources { get; }
        public DBDataSources DBDataSources { get; }
        public DataTables DataTables { get; }
    }

    public class UserDataSources : IEnumerable
    {
        readonly List<UserDataSource> list = new List<UserDataSource>();
        public int Count => list.Count;

        public UserDataSource Add(string UID, BoDataType DataType, int Length = 0)
        {
            if (list.Any(u => u.UID == UID)) throw new COMException("Data Source - Already exists (" + UID + ")", -7001);
            var u = new UserDataSource(UID, DataType, Length);
            list.Add(u);
            return u;
        }

        /// <summary>The default member, as in the client's API: `UserDataSources(alias)` in VB.</summary>
        [System.Runtime.CompilerServices.IndexerName("Item")]
        public UserDataSource this[object Index]
        {
            get
            {
                if (Index is string uid) return list.FirstOrDefault(u => u.UID == uid) ?? throw new COMException("Data Source - Alias not found (" + uid + ")", -7002);
                return list[Convert.ToInt32(Index)];
            }
        }

        public IEnumerator GetEnumerator() => list.ToList().GetEnumerator();
    }

    public class UserDataSource
    {
        string value;

        internal UserDataSource(string uid, BoDataType t, int length)
        {
            UID = uid; DataType = t; Length = length;
            value = Values.Empty(t);
        }

        public string UID { get; }
        public BoDataType DataType { get; }
        public int Length { get; }

        /// <summary>The value as stored: dates yyyyMMdd, numbers with '.'; text longer than Length is cut.</summary>
        public string ValueEx
        {
            get => value;
            set
            {
                var v = Values.Normalize(value, DataType);
                if (v == "") v = Values.Empty(DataType);
                if (Length > 0 && (DataType == BoDataType.dt_SHORT_TEXT) && v.Length > Length) v = v.Substring(0, Length);
                this.value = v;
            }
        }

        public string Value { get => ValueEx; set => ValueEx = value; }
    }

    public class DBDataSources : IEnumerable
    {
        readonly List<DBDataSource> list = new List<DBDataSource>();
        public int Count => list.Count;

        public DBDataSource Add(string TableName)
        {
            var d = list.FirstOrDefault(x => string.Equals(x.TableName, TableName, StringComparison.OrdinalIgnoreCase));
            if (d != null) return d;
            d = new DBDataSource(TableName);
            list.Add(d);
            return d;
        }

        public DBDataSource Item(object Index)
        {
            if (Index is string t) return list.FirstOrDefault(x => string.Equals(x.TableName, t, StringComparison.OrdinalIgnoreCase)) ?? throw new COMException("Data Source - Table not found (" + t + ")", -7003);
            return list[Convert.ToInt32(Index)];
        }

        public IEnumerator GetEnumerator() => list.ToList().GetEnumerator();
    }

    /// <summary>Rows of a host table: its columns are the table's in the company database; values are text as the client keeps them.</summary>
    public class DBDataSource
    {
        string[] names;
        char[] kinds;
        string[] defaults;
        readonly List<string[]> rows = new List<string[]>();

        internal DBDataSource(string table)
        {
            TableName = table;
            var t = StandIn.Db.Query("SELECT * FROM \"" + table.Replace("\"", "") + "\" WHERE 1 = 0");
            names = t.Names; kinds = t.Kinds;
            for (int i = 0; i < names.Length; i++)
                if (kinds[i] == '?' || kinds[i] == 'S') kinds[i] = StandIn.Db.ColumnKind(table, names[i]) == '?' ? 'S' : StandIn.Db.ColumnKind(table, names[i]);
            // A new record takes the text fields' default values (a user field's default), as the client's does.
            var info = StandIn.Db.Query("PRAGMA table_info(\"" + table.Replace("\"", "") + "\")");
            defaults = names.Select(n => info.Rows.Where(r => string.Equals(Convert.ToString(r[1]), n, StringComparison.OrdinalIgnoreCase))
                .Select(r => Convert.ToString(r[4])).FirstOrDefault(d => d != null && d.Length > 1 && d.StartsWith("'") && d.EndsWith("'"))?.Trim('\'')).ToArray();
        }

        public string TableName { get; }
        public int Size => rows.Count;
        public int Offset { get; set; }

        internal int Column(string alias)
        {
            int i = Array.FindIndex(names, n => string.Equals(n, alias, StringComparison.OrdinalIgnoreCase));
            if (i < 0) throw new COMException("Data Source - Alias not found (" + TableName + "." + alias + ")", -7002);
            return i;
        }

        internal BoDataType TypeOf(string alias) => kinds[Column(alias)] == 'D' ? BoDataType.dt_DATE : kinds[Column(alias)] == 'N' ? BoDataType.dt_SUM
            : kinds[Column(alias)] == 'I' ? BoDataType.dt_LONG_NUMBER : BoDataType.dt_SHORT_TEXT;

        int Col(object index) => index is string s ? Column(s) : Convert.ToInt32(index);

        public string GetValue(object Index, int RecordNumber)
        {
            if (RecordNumber < 0 || RecordNumber >= rows.Count) throw new COMException("Data Source - Record out of range", -7004);
            return rows[RecordNumber][Col(Index)];
        }

        public void SetValue(object Index, int RecordNumber, string NewVal)
        {
            if (RecordNumber < 0 || RecordNumber >= rows.Count) throw new COMException("Data Source - Record out of range", -7004);
            int c = Col(Index);
            rows[RecordNumber][c] = Values.Normalize(NewVal, kinds[c] == 'D' ? BoDataType.dt_DATE : BoDataType.dt_SHORT_TEXT);
        }

        public void InsertRecord(int RecordNumber) => rows.Insert(Math.Max(0, Math.Min(RecordNumber, rows.Count)), NewRecord().ToArray());

        IEnumerable<string> NewRecord() => names.Select((n, i) => kinds[i] == 'D' ? "" : kinds[i] == 'S' ? defaults[i] ?? "" : "0");

        /// <summary>Whether a record still holds a new record's values (a line left empty).</summary>
        internal bool IsNew(int r) => NewRecord().SequenceEqual(rows[r]);

        /// <summary>One record with every field empty (a form in find mode).</summary>
        internal void Blank() { Clear(); rows.Add(names.Select(n => "").ToArray()); }

        /// <summary>A record's values as the company database takes them (an empty date: NULL).</summary>
        internal SAPbobsCOM.Row Record(int r)
        {
            var row = new SAPbobsCOM.Row();
            for (int i = 0; i < names.Length; i++) row[names[i]] = kinds[i] == 'D' && rows[r][i] == "" ? null : SAPbobsCOM.Db.Typed(rows[r][i], kinds[i]);
            return row;
        }

        public void RemoveRecord(int RecordNumber) => rows.RemoveAt(RecordNumber);
        public void Clear() { rows.Clear(); Offset = 0; }

        /// <summary>Loads the rows of the table that meet the conditions (all of them without).</summary>
        public void Query(Conditions pConditions = null) => QueryFrom(TableName, pConditions);

        /// <summary>Loads the rows of another table with the same fields (a draft's, for its document's form).</summary>
        internal void QueryFrom(string table, Conditions pConditions)
        {
            var args = new List<object>();
            var where = pConditions == null ? "" : pConditions.Where(args);
            var t = StandIn.Db.Query("SELECT * FROM \"" + table.Replace("\"", "") + "\"" + (where == "" ? "" : " WHERE " + where), args.ToArray());
            rows.Clear(); Offset = 0;
            foreach (var r in t.Rows) rows.Add(names.Select((n, i) => t.Index(n) < 0 ? "" : Values.Text(SAPbobsCOM.Db.Typed(r[t.Index(n)], kinds[i]))).ToArray());
        }
    }

    public class DataTables : IEnumerable
    {
        readonly List<DataTable> list = new List<DataTable>();
        public int Count => list.Count;
        public DataTable Add(string UniqueID) { var d = new DataTable(UniqueID); list.Add(d); return d; }
        public DataTable Item(object Index) => Index is string s ? list.FirstOrDefault(d => d.UniqueID == s) ?? throw new COMException("DataTable not found (" + s + ")", -7005) : list[Convert.ToInt32(Index)];
        public IEnumerator GetEnumerator() => list.ToList().GetEnumerator();
    }

    /// <summary>Typed rows: text (string), integers (Integer), numbers (Double) and dates (Date, 30/12/1899 when empty).</summary>
    public class DataTable
    {
        internal readonly List<DataColumn> Cols = new List<DataColumn>();
        internal readonly List<object[]> Data = new List<object[]>();
        internal event Action Changed;

        internal DataTable(string uid) { UniqueID = uid; Columns = new DataColumns(this); Rows = new DataRows(this); }

        public string UniqueID { get; }
        public DataColumns Columns { get; }
        public DataRows Rows { get; }

        internal int Col(object c)
        {
            if (c is string s)
            {
                int i = Cols.FindIndex(x => string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase));
                if (i < 0) throw new COMException("DataTable - Column not found (" + s + ")", -7006);
                return i;
            }
            return Convert.ToInt32(c);
        }

        void Check(int row) { if (row < 0 || row >= Data.Count) throw new COMException("DataTable - Row out of range (" + row + ")", -7007); }

        public object GetValue(object Column, int rowIndex) { Check(rowIndex); return Data[rowIndex][Col(Column)]; }

        public void SetValue(object Column, int rowIndex, object Value)
        {
            Check(rowIndex);
            int c = Col(Column);
            Data[rowIndex][c] = Values.Typed(Value, Cols[c].Type);
        }

        public void Clear() { Data.Clear(); Cols.Clear(); Changed?.Invoke(); }

        internal void Fire() => Changed?.Invoke();

        /// <summary>Runs the SQL on the company database (as the data API does) and holds its result, columns and rows.</summary>
        public void ExecuteQuery(string Query)
        {
            var c = StandIn.DbCompany;
            var rs = (SAPbobsCOM.Recordset)c.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset);
            rs.DoQuery(Query);
            var t = rs.table;
            Cols.Clear(); Data.Clear();
            for (int i = 0; i < t.Names.Length; i++)
                Cols.Add(new DataColumn(t.Names[i], t.Kinds[i] == 'I' ? BoFieldsType.ft_Integer : t.Kinds[i] == 'N' ? BoFieldsType.ft_Float : t.Kinds[i] == 'D' ? BoFieldsType.ft_Date : BoFieldsType.ft_AlphaNumeric, 254));
            foreach (var r in t.Rows) Data.Add(r.Select((v, i) => Values.Typed(SAPbobsCOM.Db.Typed(v, t.Kinds[i]), Cols[i].Type)).ToArray());
            Fire();
        }

        /// <summary>The client's DataTable XML: DataTable Uid / Columns / Rows/Row/Cells/Cell (ColumnUid, Value; dates yyyyMMdd, numbers with '.').</summary>
        public string SerializeAsXML(BoDataTableXmlSelect dataTableXmlSelect)
        {
            var sb = new StringBuilder("<?xml version=\"1.0\" encoding=\"UTF-16\"?><DataTable Uid=\"" + SecurityElement.Escape(UniqueID) + "\">");
            if (dataTableXmlSelect != BoDataTableXmlSelect.dxs_DataOnly)
            {
                sb.Append("<Columns>");
                foreach (var c in Cols) sb.Append("<Column Uid=\"" + SecurityElement.Escape(c.Name) + "\" Type=\"" + (int)c.Type + "\" MaxLength=\"" + c.MaxLength + "\"/>");
                sb.Append("</Columns>");
            }
            if (dataTableXmlSelect != BoDataTableXmlSelect.dxs_MetaData)
            {
                sb.Append("<Rows>");
                foreach (var r in Data)
                {
                    sb.Append("<Row><Cells>");
                    for (int i = 0; i < Cols.Count; i++)
                        sb.Append("<Cell><ColumnUid>" + SecurityElement.Escape(Cols[i].Name) + "</ColumnUid><Value>" + SecurityElement.Escape(Values.Text(r[i])) + "</Value></Cell>");
                    sb.Append("</Cells></Row>");
                }
                sb.Append("</Rows>");
            }
            return sb.Append("</DataTable>").ToString();
        }

        /// <summary>Loads columns (Columns) and/or rows (Rows) from the client's DataTable XML; rows replace the ones held.</summary>
        public void LoadSerializedXML(BoDataTableXmlSelect dataTableXmlSelect, string xml)
        {
            var root = XDocument.Parse(xml).Root;
            var cols = root.Element("Columns");
            if (cols != null && dataTableXmlSelect != BoDataTableXmlSelect.dxs_DataOnly)
            {
                Cols.Clear(); Data.Clear();
                foreach (var c in cols.Elements("Column"))
                    Cols.Add(new DataColumn((string)c.Attribute("Uid"), (BoFieldsType)((int?)c.Attribute("Type") ?? 1), (int?)c.Attribute("MaxLength") ?? 254));
            }
            var rows = root.Element("Rows");
            if (rows != null && dataTableXmlSelect != BoDataTableXmlSelect.dxs_MetaData)
            {
                Data.Clear();
                foreach (var r in rows.Elements("Row"))
                {
                    var row = Cols.Select(c => Values.Typed("", c.Type)).ToArray();
                    foreach (var cell in r.Element("Cells")?.Elements("Cell") ?? Enumerable.Empty<XElement>())
                    {
                        int i = Col((string)cell.Element("ColumnUid"));
                        row[i] = Values.Typed((string)cell.Element("Value") ?? "", Cols[i].Type);
                    }
                    Data.Add(row);
                }
            }
            Fire();
        }
    }

    public class DataColumns : IEnumerable
    {
        readonly DataTable t;
        internal DataColumns(DataTable t) { this.t = t; }
        public int Count => t.Cols.Count;
        public DataColumn Item(object Index) => t.Cols[t.Col(Index)];

        public DataColumn Add(string UID, BoFieldsType ColFieldType, int MaxLength = 254)
        {
            var c = new DataColumn(UID, ColFieldType, MaxLength);
            t.Cols.Add(c);
            for (int i = 0; i < t.Data.Count; i++) t.Data[i] = t.Data[i].Concat(new[] { Values.Typed("", ColFieldType) }).ToArray();
            t.Fire();
            return c;
        }

        public IEnumerator GetEnumerator() => t.Cols.ToList().GetEnumerator();
    }

    public class DataColumn
    {
        internal DataColumn(string name, BoFieldsType type, int max) { Name = name; Type = type; MaxLength = max; }
        public string Name { get; }
        public BoFieldsType Type { get; }
        public int MaxLength { get; }
    }

    public class DataRows
    {
        readonly DataTable t;
        internal DataRows(DataTable t) { this.t = t; }
        public int Count => t.Data.Count;
        public void Add(int Count = 1)
        {
            for (int i = 0; i < Count; i++) t.Data.Add(t.Cols.Select(c => Values.Typed("", c.Type)).ToArray());
            t.Fire();
        }

        public void Remove(int RowIndex) { t.Data.RemoveAt(RowIndex); t.Fire(); }
        public void Clear() { t.Data.Clear(); t.Fire(); }
    }

    public class Conditions
    {
        internal readonly List<Condition> List = new List<Condition>();
        public int Count => List.Count;
        public Condition Add() { var c = new Condition(); List.Add(c); return c; }
        public Condition Item(int Index) => List[Index];

        /// <summary>The conditions as a WHERE clause on the table's columns, their values as parameters.</summary>
        internal string Where(List<object> args)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < List.Count; i++)
            {
                var c = List[i];
                sb.Append(new string('(', c.BracketOpenNum)).Append(c.Test(args)).Append(new string(')', c.BracketCloseNum));
                if (i < List.Count - 1) sb.Append(c.Relationship == BoConditionRelationship.cr_OR ? " OR " : " AND ");
            }
            return sb.ToString();
        }

        internal Conditions Copy()
        {
            var n = new Conditions();
            foreach (var c in List) n.List.Add((Condition)c.MemberwiseCopy());
            return n;
        }
    }

    public class Condition
    {
        public string Alias { get; set; } = "";
        public BoConditionOperation Operation { get; set; } = BoConditionOperation.co_EQUAL;
        public string CondVal { get; set; } = "";
        public string CondEndVal { get; set; } = "";
        public BoConditionRelationship Relationship { get; set; }
        public bool CompareFields { get; set; }
        public string ComparedAlias { get; set; } = "";
        public int BracketOpenNum { get; set; }
        public int BracketCloseNum { get; set; }

        internal object MemberwiseCopy() => MemberwiseClone();

        internal string Test(List<object> args)
        {
            string col = "\"" + Alias.Replace("\"", "") + "\"";
            string P(object v) { args.Add(v); return "@p" + (args.Count - 1); }
            string val = CompareFields ? "\"" + ComparedAlias.Replace("\"", "") + "\"" : P(CondVal);
            switch (Operation)
            {
                case BoConditionOperation.co_GRATER_THAN: return col + " > " + val;
                case BoConditionOperation.co_LESS_THAN: return col + " < " + val;
                case BoConditionOperation.co_GRATER_EQUAL: return col + " >= " + val;
                case BoConditionOperation.co_LESS_EQUAL: return col + " <= " + val;
                case BoConditionOperation.co_NOT_EQUAL: return col + " <> " + val;
                case BoConditionOperation.co_CONTAIN: return col + " LIKE '%' || " + val + " || '%'";
                case BoConditionOperation.co_NOT_CONTAIN: return col + " NOT LIKE '%' || " + val + " || '%'";
                case BoConditionOperation.co_START: return col + " LIKE " + val + " || '%'";
                case BoConditionOperation.co_END: return col + " LIKE '%' || " + val;
                case BoConditionOperation.co_BETWEEN: return col + " BETWEEN " + val + " AND " + P(CondEndVal);
                case BoConditionOperation.co_NOT_BETWEEN: return col + " NOT BETWEEN " + val + " AND " + P(CondEndVal);
                case BoConditionOperation.co_IS_NULL: return "(" + col + " IS NULL OR " + col + " = '')";
                case BoConditionOperation.co_NOT_NULL: return "(" + col + " IS NOT NULL AND " + col + " <> '')";
                default: return col + " = " + val;
            }
        }
    }
}
