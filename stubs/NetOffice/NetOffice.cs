// Stand-in for NetOffice.ExcelApi (Excel automation, which needs Excel itself): a worksheet is an in-memory grid of
// cells, and Cells(row, column) gives the Range of one cell with its Value and Text.
using System;
using System.Collections.Generic;

namespace NetOffice.ExcelApi
{
    public class Range
    {
        private readonly Worksheet sheet;
        private readonly string key;
        internal Range(Worksheet sheet, string key) { this.sheet = sheet; this.key = key; }
        public object Value { get => sheet.Values.TryGetValue(key, out var v) ? v : null; set => sheet.Values[key] = value; }
        public string Text => Convert.ToString(Value);
        public Range this[object rowIndex, object columnIndex] => sheet.Cell(rowIndex, columnIndex);
    }

    public class Worksheet
    {
        internal readonly Dictionary<string, object> Values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public string Name { get; set; } = "";
        public Range Cells => new Range(this, "");
        public Range get_Range(string cell) => new Range(this, cell);
        /// <summary>The cell at a row and a column given by number or by letters ("C" is 3).</summary>
        internal Range Cell(object row, object column)
        {
            var c = Convert.ToString(column).Trim().ToUpperInvariant();
            if (c.Length > 0 && char.IsLetter(c[0])) { var n = 0; foreach (var ch in c) n = n * 26 + (ch - 'A' + 1); c = n.ToString(); }
            return new Range(this, Convert.ToInt32(row) + "," + c);
        }
    }
}
