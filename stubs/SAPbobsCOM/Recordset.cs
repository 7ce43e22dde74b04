// Stand-in for the ERP's data API (SAPbobsCOM): Recordset runs SQL on the company database (through Dialect),
// and Fields/Field give the typed values of its current row, or of a business object's user fields.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security;
using System.Text;

namespace SAPbobsCOM
{
    public class Recordset
    {
        readonly Company company;
        internal Table table = new Table { Names = new string[0], Kinds = new char[0] };
        int pos;

        internal Recordset(Company company) { this.company = company; }
        internal Recordset(Company company, Table t) : this(company) { table = t; }

        /// <summary>Runs a statement or script; a failing one throws a COMException and sets the company's last error.</summary>
        public void DoQuery(string QueryStr)
        {
            company.ClearError();
            try
            {
                table = company.Db.Run(QueryStr) ?? new Table { Names = new string[0], Kinds = new char[0] };
                pos = 0;
            }
            catch (Exception ex) when (!(ex is COMException))
            {
                company.SetError(-1, ex.Message);
                throw new COMException(ex.Message, -1);
            }
        }

        public bool EoF => pos >= table.Rows.Count;
        public bool BoF => pos <= 0;
        public int RecordCount => table.Rows.Count;
        public void MoveNext() { if (pos < table.Rows.Count) pos++; }
        public void MoveFirst() => pos = 0;
        public Fields Fields => new Fields(Enumerable.Range(0, table.Names.Length).Select(k => RowField(k)).ToList());
        internal object[] Current => pos < table.Rows.Count ? table.Rows[pos] : null;

        // A field reads the current row whenever it is read, so a Fields taken once follows MoveNext, as the host's does.
        Field RowField(int k) => new Field(table.Names[k], table.Kinds[k], () => Current?[k], v => { var row = Current; if (row != null) row[k] = v; });

        /// <summary>The rows as the data API's XML: Recordset/Rows/Row/Fields/Field with Alias and Value (dates yyyyMMdd, numbers with '.').</summary>
        public string GetFixedXML(RecordsetXMLModeEnum Mode)
        {
            var sb = new StringBuilder("<?xml version=\"1.0\" encoding=\"UTF-16\"?><Recordset xmlns=\"http://www.sap.com/SBO/SDK/DI\"><Rows>");
            foreach (var row in table.Rows)
            {
                sb.Append("<Row><Fields>");
                for (int k = 0; k < table.Names.Length; k++)
                {
                    // NULL gives "" for text and dates, and 0 for numbers, as Field.Value does.
                    var v = Db.Typed(row[k], table.Kinds[k]);
                    var s = row[k] == null && table.Kinds[k] == 'D' ? "" : v is DateTime d ? d.ToString("yyyyMMdd", CultureInfo.InvariantCulture) : Convert.ToString(v, CultureInfo.InvariantCulture);
                    sb.Append("<Field><Alias>").Append(SecurityElement.Escape(table.Names[k])).Append("</Alias><Value>").Append(SecurityElement.Escape(s)).Append("</Value></Field>");
                }
                sb.Append("</Fields></Row>");
            }
            return sb.Append("</Rows></Recordset>").ToString();
        }
    }

    public class Fields : IEnumerable
    {
        readonly List<Field> list;
        readonly Func<string, Field> make;
        internal Fields(List<Field> list, Func<string, Field> make = null) { this.list = list; this.make = make; }

        public int Count => list.Count;

        /// <summary>A field by position or by name (in any case).</summary>
        public Field Item(object Index)
        {
            if (Index is string name)
            {
                var f = list.FirstOrDefault(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase)) ?? make?.Invoke(name);
                if (f == null) throw new COMException("Item - The field '" + name + "' does not exist", -1);
                return f;
            }
            int i = Convert.ToInt32(Index);
            if (i < 0 || i >= list.Count) throw new COMException("Item - Index out of range", -1);
            return list[i];
        }

        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class Field
    {
        readonly char kind;
        readonly Func<object> get;
        readonly Action<object> set;
        internal Field(string name, char kind, Func<object> get, Action<object> set) { Name = name; this.kind = kind; this.get = get; this.set = set; }

        public string Name { get; }
        public object Value { get => Db.Typed(get(), kind); set => set(value); }
        public BoYesNoEnum IsNull() => get() == null ? BoYesNoEnum.tYES : BoYesNoEnum.tNO;
        public void SetNullValue() => set(null);
    }
}
