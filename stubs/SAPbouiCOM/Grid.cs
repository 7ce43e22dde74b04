// Stand-in for the ERP client's UI API (SAPbouiCOM): a grid shows the rows of its DataTable (row 0 the first), one
// column for each of the table's, and keeps which rows the user selected.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace SAPbouiCOM
{
    public class Grid
    {
        DataTable table;
        internal readonly List<GridColumnObject> Cols = new List<GridColumnObject>();
        internal readonly List<int> Selected = new List<int>();
        internal int FocusRow = -1, FocusCol = -1;

        internal Grid(Item item)
        {
            Item = item;
            Columns = new GridColumns(this);
            Rows = new GridRows(this);
            CommonSetting = new CommonSetting();
            RowHeaders = new RowHeaders();
        }

        public Item Item { get; }
        public GridColumns Columns { get; }
        public GridRows Rows { get; }
        public CommonSetting CommonSetting { get; }
        public RowHeaders RowHeaders { get; }
        public int CollapseLevel { get; set; }
        public BoMatrixSelect SelectionMode { get; set; } = BoMatrixSelect.ms_Auto;

        /// <summary>The table shown; setting it (or filling it) makes the grid's columns from its columns.</summary>
        public DataTable DataTable
        {
            get => table;
            set
            {
                if (table != null) table.Changed -= Rebuild;
                table = value;
                if (table != null) table.Changed += Rebuild;
                Rebuild();
            }
        }

        void Rebuild()
        {
            Selected.Clear();
            if (table == null) { Cols.Clear(); return; }
            var keep = Cols.ToDictionary(c => c.UniqueID, StringComparer.OrdinalIgnoreCase);
            Cols.Clear();
            foreach (var c in table.Cols)
                Cols.Add(keep.TryGetValue(c.Name, out var old) ? old : new GridColumnObject(this, c.Name));
        }

        public void AutoResizeColumns() { }

        /// <summary>The DataTable row of a grid row (rows are not grouped here, so the same number).</summary>
        public int GetDataTableRowIndex(int RowIndex) => RowIndex;

        public CellPosition GetCellFocus() => FocusRow < 0 ? null : new CellPosition { rowIndex = FocusRow, ColumnIndex = FocusCol };

        public void SetCellFocus(int RowIndex, int ColumnIndex) { FocusRow = RowIndex; FocusCol = ColumnIndex; }

        /// <summary>A click on a cell: a check box column's cell turns Y to N and back.</summary>
        internal void PressCell(string col, int row)
        {
            int c = table.Col(col);
            if (Cols[c].Type == BoGridColumnType.gct_CheckBox) table.SetValue(c, row, Equals(table.GetValue(c, row), "Y") ? "N" : "Y");
        }

        internal void Select(int row, bool add)
        {
            if (table == null || row < 0 || row >= table.Data.Count) throw new COMException("Grid - Row out of range (" + row + ")", -7007);
            if (!add) Selected.Clear();
            if (!Selected.Contains(row)) Selected.Add(row);
        }
    }

    public class CellPosition
    {
        public int rowIndex { get; set; }
        public int ColumnIndex { get; set; }
    }

    public class GridColumns : IEnumerable
    {
        readonly Grid g;
        internal GridColumns(Grid g) { this.g = g; }
        public int Count => g.Cols.Count;

        /// <summary>A column by unique ID ("RowsHeader" is the row headers) or position; cast it to EditTextColumn, ComboBoxColumn or CheckBoxColumn.</summary>
        public GridColumn Item(object Index)
        {
            if (Index is string s)
            {
                if (s == "RowsHeader") return new GridColumnObject(g, "RowsHeader");
                return g.Cols.FirstOrDefault(c => string.Equals(c.UniqueID, s, StringComparison.OrdinalIgnoreCase)) ?? throw new COMException("Grid - Column not found (" + s + ")", -7006);
            }
            return g.Cols[Convert.ToInt32(Index)];
        }

        public IEnumerator GetEnumerator() => g.Cols.ToList().GetEnumerator();
    }

    /// <summary>The part of a column the code reaches by this name (the click).</summary>
    public interface IGridColumn
    {
        void Click(int RowIndex = 0, bool DoubleClick = false, BoMouseButton MouseBtn = BoMouseButton.mb_Left);
    }

    public interface GridColumn : IGridColumn
    {
        string UniqueID { get; }
        BoGridColumnType Type { get; set; }
        TitleObject TitleObject { get; }
        string Description { get; set; }
        int Width { get; set; }
        bool Visible { get; set; }
        bool Editable { get; set; }
        bool RightJustified { get; set; }
        int ForeColor { get; set; }
        int BackColor { get; set; }
        int TextStyle { get; set; }
    }

    public interface EditTextColumn : GridColumn
    {
        string LinkedObjectType { get; set; }
        ColumnSetting ColumnSetting { get; }
        string ChooseFromListUID { get; set; }
        string ChooseFromListAlias { get; set; }
    }

    public interface ComboBoxColumn : GridColumn
    {
        ValidValues ValidValues { get; }
        BoComboDisplayType DisplayType { get; set; }
        BoExpandType ExpandType { get; set; }
    }

    public interface CheckBoxColumn : GridColumn
    {
        string ValOn { get; set; }
        string ValOff { get; set; }
    }

    /// <summary>One column of a grid; the client's column objects are all of these kinds at once, by its Type.</summary>
    internal class GridColumnObject : EditTextColumn, ComboBoxColumn, CheckBoxColumn
    {
        readonly Grid g;
        internal GridColumnObject(Grid g, string uid) { this.g = g; UniqueID = uid; TitleObject = new TitleObject(uid); }

        public string UniqueID { get; }
        public BoGridColumnType Type { get; set; } = BoGridColumnType.gct_EditText;
        public TitleObject TitleObject { get; }
        public string Description { get; set; } = "";
        public int Width { get; set; } = 80;
        public bool Visible { get; set; } = true;
        public bool Editable { get; set; } = true;
        public bool RightJustified { get; set; }
        public int ForeColor { get; set; } = -1;
        public int BackColor { get; set; } = -1;
        public int TextStyle { get; set; }
        public string LinkedObjectType { get; set; } = "";
        public ColumnSetting ColumnSetting { get; } = new ColumnSetting();
        public string ChooseFromListUID { get; set; } = "";
        public string ChooseFromListAlias { get; set; } = "";
        public ValidValues ValidValues { get; } = new ValidValues();
        public BoComboDisplayType DisplayType { get; set; }
        public BoExpandType ExpandType { get; set; }
        public string ValOn { get; set; } = "Y";
        public string ValOff { get; set; } = "N";

        /// <summary>A click on a cell: on the row headers it selects the row (with Shift or Ctrl among the selected).</summary>
        public void Click(int RowIndex = 0, bool DoubleClick = false, BoMouseButton MouseBtn = BoMouseButton.mb_Left)
        {
            if (UniqueID == "RowsHeader") g.Select(RowIndex, false);
            else g.SetCellFocus(RowIndex, g.Cols.IndexOf(this));
        }
    }

    public class TitleObject
    {
        internal TitleObject(string caption) { Caption = caption; }
        public string Caption { get; set; }
        public bool Sortable { get; set; }
        public void Click(BoCellClickType ClickType = BoCellClickType.ct_Regular, int ModifiersFlag = 0) { }
    }

    public class ColumnSetting
    {
        public BoColumnSumType SumType { get; set; }
    }

    public class RowHeaders
    {
        public int Width { get; set; } = 20;
    }

    public class CommonSetting
    {
        public int FixedColumnsCount { get; set; }
        public void SetCellFontColor(int Row, int Column, int Color) { }
        public void SetRowBackColor(int Row, int Color) { }
        public void SetCellEditable(int Row, int Column, bool Editable) { }
    }

    public class GridRows
    {
        readonly Grid g;
        internal GridRows(Grid g) { this.g = g; SelectedRows = new SelectedRows(g); }
        public int Count => g.DataTable?.Data.Count ?? 0;
        public SelectedRows SelectedRows { get; }
        public bool IsLeaf(int RowIndex) => true;
        public bool IsSelected(int RowIndex) => g.Selected.Contains(RowIndex);
        public void ExpandAll() { }
        public void CollapseAll() { }
    }

    public class SelectedRows
    {
        readonly Grid g;
        internal SelectedRows(Grid g) { this.g = g; }
        public int Count => g.Selected.Count;
        public void Add(int RowIndex) => g.Select(RowIndex, true);
        public void AddRange(int StartRowIndex, int Count) { for (int i = 0; i < Count; i++) g.Select(StartRowIndex + i, true); }
        public void Remove(int RowIndex) => g.Selected.Remove(RowIndex);
        public void Clear() => g.Selected.Clear();

        /// <summary>The Index-th selected row, in row order or in the order they were selected.</summary>
        public int Item(object Index, BoOrderType OrderType = BoOrderType.ot_SelectionOrder)
        {
            var l = OrderType == BoOrderType.ot_RowOrder ? g.Selected.OrderBy(r => r).ToList() : g.Selected;
            return l[Convert.ToInt32(Index)];
        }
    }
}
