// Stand-in for the ERP client's UI API (SAPbouiCOM): a matrix holds rows of cells (row 1 the first), one per column;
// a column bound to a data source takes a new row's value from it (AddRow) and loads or flushes it whole.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security;
using System.Text;

namespace SAPbouiCOM
{
    public class Matrix : Controls.IRaises
    {
        internal readonly List<Column> Cols = new List<Column>();
        internal readonly List<Dictionary<string, string>> Data = new List<Dictionary<string, string>>();
        internal readonly List<int> Selected = new List<int>();

        internal Matrix(Item item) { Item = item; Columns = new Columns(this); }

        public Item Item { get; }
        public Columns Columns { get; }
        public CommonSetting CommonSetting { get; } = new CommonSetting();
        public int RowCount => Data.Count;
        public BoMatrixSelect SelectionMode { get; set; } = BoMatrixSelect.ms_Auto;
        public event _IItemEvents_AfterEventHandler DoubleClickAfter;
        public event _IItemEvents_AfterEventHandler ClickAfter;

        void Controls.IRaises.After(ItemEvent e)
        {
            if (e.EventType == BoEventTypes.et_DOUBLE_CLICK) DoubleClickAfter?.Invoke(this, new SBOItemEventArg(e));
            if (e.EventType == BoEventTypes.et_CLICK) ClickAfter?.Invoke(this, new SBOItemEventArg(e));
        }

        internal void CheckRow(int row) { if (row < 1 || row > Data.Count) throw new COMException("Matrix - Row out of range (" + row + ")", -7007); }

        /// <summary>Adds rows at Position (after the last when -1); bound columns take their data source's value.</summary>
        public void AddRow(int RowCount = 1, int Position = -1)
        {
            int at = Position < 0 || Position > Data.Count ? Data.Count : Position;
            for (int i = 0; i < RowCount; i++)
                Data.Insert(at + i, Cols.ToDictionary(c => c.UniqueID, c => c.DataBind.DataBound ? c.DataBind.Get() : c.Default));
        }

        public void DeleteRow(int RowIndex) { CheckRow(RowIndex); Data.RemoveAt(RowIndex - 1); Selected.Remove(RowIndex); }
        public void Clear() { Data.Clear(); Selected.Clear(); }
        public bool IsRowSelected(int RowIndex) => Selected.Contains(RowIndex);

        public void SelectRow(int RowIndex, bool Select, bool MultiSelect)
        {
            CheckRow(RowIndex);
            if (!MultiSelect) Selected.Clear();
            if (Select) { if (!Selected.Contains(RowIndex)) Selected.Add(RowIndex); }
            else Selected.Remove(RowIndex);
        }

        /// <summary>The first selected row after RowIndex (0 from the start), or -1.</summary>
        public int GetNextSelectedRow(int RowIndex = 0, BoOrderType OrderType = BoOrderType.ot_SelectionOrder)
        {
            var l = OrderType == BoOrderType.ot_RowOrder ? Selected.OrderBy(r => r).ToList() : Selected;
            if (RowIndex <= 0) return l.Count == 0 ? -1 : l[0];
            int i = l.IndexOf(RowIndex);
            return i < 0 || i + 1 >= l.Count ? -1 : l[i + 1];
        }

        /// <summary>
        /// SetCellFocus does nothing in this stub, so neither focus nor any event follows from it,
        /// unlike the client, which moves the focus to that cell.
        /// </summary>
        public void SetCellFocus(int RowIndex, int ColumnIndex) { }

        public object GetCellSpecific(object ColumnUID, int RowIndex) => Columns.Item(ColumnUID).Cells.Item(RowIndex).Specific;

        /// <summary>The DataTable a client's report form shows in this matrix (its form XML: &lt;specific DataTable=..&gt;).</summary>
        internal DataTable Source;

        /// <summary>Fills the matrix from the DB data sources its columns are bound to (one row per record); a report's
        /// matrix from its DataTable (a column takes the table's column of the same name).</summary>
        public void LoadFromDataSource()
        {
            if (Source != null)
            {
                Data.Clear();
                foreach (var r in Source.Data)
                    Data.Add(Cols.ToDictionary(c => c.UniqueID, c => Source.Cols.FindIndex(x => x.Name == c.UniqueID) is int i && i >= 0 ? Values.Text(r[i]) : c.Default));
                return;
            }
            var bound = Cols.Where(c => c.DataBind.DataBound && c.DataBind.TableName != "").ToList();
            var form = Item.Form;
            int n = bound.Count == 0 ? 0 : bound.Max(c => form.DataSources.DBDataSources.Item(c.DataBind.TableName).Size);
            Data.Clear();
            for (int r = 0; r < n; r++)
                Data.Add(Cols.ToDictionary(c => c.UniqueID, c =>
                {
                    if (!c.DataBind.DataBound || c.DataBind.TableName == "") return c.Default;
                    var db = form.DataSources.DBDataSources.Item(c.DataBind.TableName);
                    return r < db.Size ? db.GetValue(c.DataBind.Alias, r) : "";
                }));
        }

        public void LoadFromDataSourceEx(bool ReloadAll = true) => LoadFromDataSource();

        /// <summary>Writes the rows back into the DB data sources the columns are bound to (as many records as rows).</summary>
        public void FlushToDataSource()
        {
            var form = Item.Form;
            foreach (var table in Cols.Where(c => c.DataBind.DataBound && c.DataBind.TableName != "").Select(c => c.DataBind.TableName).Distinct(StringComparer.OrdinalIgnoreCase))
            {
                var db = form.DataSources.DBDataSources.Item(table);
                while (db.Size > Data.Count) db.RemoveRecord(db.Size - 1);
                while (db.Size < Data.Count) db.InsertRecord(db.Size);
                for (int r = 0; r < Data.Count; r++)
                    foreach (var c in Cols.Where(c => c.DataBind.DataBound && string.Equals(c.DataBind.TableName, table, StringComparison.OrdinalIgnoreCase)))
                        db.SetValue(c.DataBind.Alias, r, Data[r][c.UniqueID]);
            }
        }

        /// <summary>The client's matrix XML (mxs_All): the item's properties, ColumnsInfo/ColumnInfo and Rows/Row/Columns/Column (ID, Value).</summary>
        public string SerializeAsXML(BoMatrixXmlSelect XmlSelect)
        {
            string E(string n, object v) => "<" + n + ">" + SecurityElement.Escape(v is bool b ? (b ? "1" : "0") : Convert.ToString(v)) + "</" + n + ">";
            var it = Item;
            var sb = new StringBuilder("<?xml version=\"1.0\" encoding=\"UTF-16\"?><Matrix>");
            sb.Append(E("AffectsFormMode", it.AffectsFormMode)).Append(E("BackColor", it.BackColor)).Append(E("Description", it.Description))
              .Append(E("DisplayDesc", it.DisplayDesc)).Append(E("Enabled", it.Enabled)).Append(E("FontSize", it.FontSize)).Append(E("ForeColor", it.ForeColor))
              .Append(E("FromPane", it.FromPane)).Append(E("Height", it.Height)).Append(E("Layout", 0)).Append(E("Left", it.Left)).Append(E("LinkTo", it.LinkTo))
              .Append(E("RightJustified", it.RightJustified)).Append(E("TextStyle", it.TextStyle)).Append(E("Top", it.Top)).Append(E("ToPane", it.ToPane))
              .Append(E("Type", (int)it.Type)).Append(E("UniqueID", it.UniqueID)).Append(E("Visible", it.Visible)).Append(E("Width", it.Width));
            sb.Append("<ColumnsInfo>");
            foreach (var c in Cols)
            {
                sb.Append("<ColumnInfo>").Append(E("UniqueID", c.UniqueID)).Append(E("Title", c.TitleObject.Caption))
                  .Append("<DataBind>").Append(E("Alias", c.DataBind.Alias)).Append(E("DataBound", c.DataBind.DataBound)).Append(E("TableName", c.DataBind.TableName)).Append("</DataBind>")
                  .Append("<ValidValues>");
                foreach (ValidValue v in c.ValidValues) sb.Append("<ValidValue>").Append(E("Description", v.Description)).Append(E("Value", v.Value)).Append("</ValidValue>");
                sb.Append("</ValidValues></ColumnInfo>");
            }
            sb.Append("</ColumnsInfo>");
            if (XmlSelect == BoMatrixXmlSelect.mxs_All)
            {
                sb.Append("<Rows>");
                foreach (var r in Data)
                {
                    sb.Append("<Row>").Append(E("Visible", true)).Append("<Columns>");
                    foreach (var c in Cols) sb.Append("<Column>").Append(E("ID", c.UniqueID)).Append(E("Value", r[c.UniqueID])).Append("</Column>");
                    sb.Append("</Columns></Row>");
                }
                sb.Append("</Rows>");
            }
            return sb.Append("</Matrix>").ToString();
        }
    }

    public class Columns : IEnumerable
    {
        readonly Matrix m;
        internal Columns(Matrix m) { this.m = m; }
        public int Count => m.Cols.Count;

        public Column Item(object Index)
        {
            if (Index is string s) return m.Cols.FirstOrDefault(c => c.UniqueID == s) ?? throw new COMException("Matrix - Column not found (" + s + ")", -7006);
            return m.Cols[Convert.ToInt32(Index)];
        }

        public Column Add(string UniqueID, BoFormItemTypes Type)
        {
            var c = new Column(m, UniqueID, Type);
            m.Cols.Add(c);
            foreach (var r in m.Data) r[UniqueID] = "";
            return c;
        }

        public void Remove(object Index) { var c = Item(Index); m.Cols.Remove(c); foreach (var r in m.Data) r.Remove(c.UniqueID); }
        public IEnumerator GetEnumerator() => m.Cols.ToList().GetEnumerator();
    }

    public class Column
    {
        internal readonly Matrix M;

        internal Column(Matrix m, string uid, BoFormItemTypes type)
        {
            M = m; UniqueID = uid; Type = type;
            DataBind = new DataBind(m.Item.Form);
            TitleObject = new TitleObject(uid);
            Cells = new Cells(this);
        }

        public string UniqueID { get; }
        public BoFormItemTypes Type { get; }
        public DataBind DataBind { get; }
        public TitleObject TitleObject { get; }
        public Cells Cells { get; }
        public ValidValues ValidValues { get; } = new ValidValues();
        public ColumnSetting ColumnSetting { get; } = new ColumnSetting();
        public string Description { get; set; } = "";
        public bool Visible { get; set; } = true;
        public bool Editable { get; set; } = true;
        public int Width { get; set; } = 60;
        public bool RightJustified { get; set; }
        public bool DisplayDesc { get; set; }
        public string ValOn { get; set; } = "Y";
        public string ValOff { get; set; } = "N";
        public string ChooseFromListUID { get; set; } = "";
        public string ChooseFromListAlias { get; set; } = "";
        public BoExpandType ExpandType { get; set; }
        public int ForeColor { get; set; } = -1;
        public int BackColor { get; set; } = -1;
        public int TextStyle { get; set; }
        public bool AffectsFormMode { get; set; } = true;

        internal string Default = "";
        internal BoDataType ValueType => DataBind.DataBound ? DataBind.DataType : BoDataType.dt_SHORT_TEXT;
    }

    public class Cells
    {
        readonly Column c;
        internal Cells(Column c) { this.c = c; }
        public int Count => c.M.RowCount;
        public Cell Item(object Index) { int r = Convert.ToInt32(Index); c.M.CheckRow(r); return new Cell(c, r); }
    }

    public class Cell
    {
        readonly Column c;
        readonly int row;
        internal Cell(Column c, int row) { this.c = c; this.row = row; }

        /// <summary>The cell as a control of its column's type, reading and writing the cell.</summary>
        public object Specific
        {
            get
            {
                ValueControl v;
                switch (c.Type)
                {
                    case BoFormItemTypes.it_COMBO_BOX: var cb = new ComboBox(null); foreach (ValidValue x in c.ValidValues) cb.ValidValues.Add(x.Value, x.Description); v = cb; break;
                    case BoFormItemTypes.it_CHECK_BOX: v = new CheckBox(null) { ValOn = c.ValOn, ValOff = c.ValOff }; break;
                    default: v = new EditText(null); break;
                }
                v.CellType = c.ValueType;
                v.CellGet = () => c.M.Data[row - 1][c.UniqueID];
                v.CellSet = s => c.M.Data[row - 1][c.UniqueID] = s;
                return v;
            }
        }
    }
}
