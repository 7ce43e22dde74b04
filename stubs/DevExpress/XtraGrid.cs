// Stand-in for DevExpress.XtraGrid: a grid control that holds its data source and views; the views reach rows by
// handle (the index in the data source), keep columns, selection and focus, and write their column layout as XML.
// Nothing is painted: the control is an empty Windows Forms Control.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using DevExpress.Data;
using DevExpress.Utils;
using DevExpress.Utils.Menu;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.XtraGrid
{
    public class GridControlNavigator : NavigatorBase { }

    public class ViewRepositoryCollection : List<BaseView> { }
    public class BaseViewCollection : List<BaseView> { }

    public class GridSummaryItem
    {
        public string FieldName { get; set; } = "";
        public string DisplayFormat { get; set; } = "";
        public SummaryItemType SummaryType { get; set; } = SummaryItemType.None;
        public void Assign(GridSummaryItem source) { FieldName = source.FieldName; DisplayFormat = source.DisplayFormat; SummaryType = source.SummaryType; }
    }
    public class GridColumnSummaryItem : GridSummaryItem { }
    public class GridGroupSummaryItem : GridSummaryItem
    {
        public GridGroupSummaryItem() { }
        public GridGroupSummaryItem(SummaryItemType type, string fieldName, GridColumn showInColumn, string displayFormat) { SummaryType = type; FieldName = fieldName; ShowInGroupColumnFooter = showInColumn; DisplayFormat = displayFormat; }
        public GridColumn ShowInGroupColumnFooter { get; set; }
        public string ShowInGroupColumnFooterName { get; set; } = "";
    }
    public class GridGroupSummaryItemCollection : List<GridGroupSummaryItem>
    {
        public GridGroupSummaryItem Add(SummaryItemType type, string fieldName, GridColumn showInColumn, string displayFormat) { var i = new GridGroupSummaryItem(type, fieldName, showInColumn, displayFormat); Add(i); return i; }
    }
    public class GridColumnSummaryItemCollection : List<GridColumnSummaryItem>
    {
        public int ActiveCount => this.Count(i => i.SummaryType != SummaryItemType.None);
        public GridColumnSummaryItem Add(SummaryItemType type, string fieldName, string displayFormat) { var i = new GridColumnSummaryItem { SummaryType = type, FieldName = fieldName, DisplayFormat = displayFormat }; Add(i); return i; }
    }

    /// <summary>Holds the data source and the views; a view reads rows from DataList.</summary>
    public class GridControl : Control, ISupportInitialize
    {
        /// <summary>
        /// These three handle values match the library's constants, so code that compares against
        /// them keeps working.
        /// </summary>
        public const int InvalidRowHandle = int.MinValue;
        public const int NewItemRowHandle = int.MinValue + 1;
        public const int AutoFilterRowHandle = int.MinValue + 2;

        private object dataSource;
        private BaseView mainView;
        private bool initializing;

        public GridControl() { EmbeddedNavigator = new GridControlNavigator(); }

        public object DataSource
        {
            get => dataSource;
            set
            {
                dataSource = value;
                if (!initializing) foreach (var v in Views) v.OnDataSourceChanged();
            }
        }
        public string DataMember { get; set; } = "";

        /// <summary>The rows the data source offers now (a DataTable gives its default view).</summary>
        public IList DataList => dataSource == null ? null : ListBindingHelper.GetList(dataSource, DataMember) as IList;

        public BaseView MainView
        {
            get => mainView;
            set { mainView = value; if (value != null) { value.GridControl = this; if (!Views.Contains(value)) Views.Add(value); } }
        }
        public BaseView FocusedView { get => MainView; set => MainView = value; }
        public BaseViewCollection Views { get; } = new BaseViewCollection();
        public ViewRepositoryCollection ViewCollection { get; } = new ViewRepositoryCollection();
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public GridControlNavigator EmbeddedNavigator { get; }
        public bool UseEmbeddedNavigator { get; set; }
        public bool ShowOnlyPredefinedDetails { get; set; }
        public object MenuManager { get; set; }
        /// <summary>
        /// Printing is never available in this stub, and ShowPrintPreview does nothing; in the
        /// library both depend on the printing library being present.
        /// </summary>
        public bool IsPrintingAvailable => false;
        public void ShowPrintPreview() { }
        /// <summary>
        /// ForceInitialize, BeginUpdate and EndUpdate do nothing here, since nothing is painted or
        /// deferred.
        /// </summary>
        public void ForceInitialize() { }
        public void BeginUpdate() { }
        public void EndUpdate() { }
        public void RefreshDataSource() { foreach (var v in Views) v.RefreshData(); }
        public void BeginInit() => initializing = true;
        public void EndInit()
        {
            initializing = false;
            foreach (var v in Views) if (v is ColumnView cv && cv.Columns.Count == 0) cv.OnDataSourceChanged();
        }
    }
}

namespace DevExpress.XtraGrid.Columns
{
    public enum FixedStyle { None, Left, Right }

    public class OptionsColumn
    {
        public bool AllowEdit { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool ShowInCustomizationForm { get; set; } = true;
        public DefaultBoolean AllowGroup { get; set; } = DefaultBoolean.Default;
        public DefaultBoolean AllowSort { get; set; } = DefaultBoolean.Default;
    }
    public class OptionsColumnEditForm { public string Caption { get; set; } = ""; }

    public class GridColumn
    {
        private int visibleIndex = -1;
        private bool visible;
        internal ColumnView view;
        public string Name { get; set; } = "";
        public string FieldName { get; set; } = "";
        public string Caption { get; set; } = "";
        public string CustomizationCaption { get; set; } = "";
        public string ToolTip { get; set; } = "";
        public object Tag { get; set; }
        public int Width { get; set; } = 75;
        public int MaxWidth { get; set; }
        public int GroupIndex { get; set; } = -1;
        public int SortIndex { get; set; } = -1;
        public ColumnSortOrder SortOrder { get; set; }
        public FixedStyle Fixed { get; set; }
        public bool ReadOnly => OptionsColumn.ReadOnly;
        public UnboundColumnType UnboundType { get; set; }
        public string UnboundExpression { get; set; } = "";
        public bool ShowUnboundExpressionMenu { get; set; }
        public ColumnGroupInterval GroupInterval { get; set; }
        public RepositoryItem ColumnEdit { get; set; }
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public AppearanceObject AppearanceCell { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHeader { get; } = new AppearanceObject();
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
        public OptionsColumnEditForm OptionsEditForm { get; } = new OptionsColumnEditForm();
        public GridColumnSummaryItemCollection Summary { get; } = new GridColumnSummaryItemCollection();
        public GridColumnSummaryItem SummaryItem => Summary.Count > 0 ? Summary[0] : AddSummary();
        private GridColumnSummaryItem AddSummary() { var s = new GridColumnSummaryItem { FieldName = FieldName }; Summary.Add(s); return s; }
        public ColumnView View => view;
        public GridControl GridControl => view?.GridControl;
        internal Type DataType { get; set; }

        /// <summary>The type of the values: the unbound type, else the type of the bound field.</summary>
        public Type ColumnType
        {
            get
            {
                switch (UnboundType)
                {
                    case UnboundColumnType.Integer: return typeof(int);
                    case UnboundColumnType.Decimal: return typeof(decimal);
                    case UnboundColumnType.DateTime: return typeof(DateTime);
                    case UnboundColumnType.String: return typeof(string);
                    case UnboundColumnType.Boolean: return typeof(bool);
                    case UnboundColumnType.Object: return typeof(object);
                }
                return DataType ?? view?.GetFieldType(FieldName) ?? typeof(object);
            }
        }

        public bool Visible
        {
            get => visible;
            set { if (visible == value) return; visible = value; if (view != null) view.Reindex(this, value ? int.MaxValue : -1); else visibleIndex = value ? Math.Max(visibleIndex, 0) : -1; }
        }
        public int VisibleIndex
        {
            get => visibleIndex;
            set { if (view != null) view.Reindex(this, value); else { visibleIndex = value; visible = value >= 0; } }
        }
        internal void SetVisibleIndex(int index) { visibleIndex = index; visible = index >= 0; }
        public void Group() => GroupIndex = 0;
        public void UnGroup() => GroupIndex = -1;
        public override string ToString() => Caption != "" ? Caption : FieldName;
    }
    public enum ColumnGroupInterval { Default, Value, Date, DateMonth, DateYear, DateRange, Alphabetical, DisplayText }

    public class GridColumnCollection : CollectionBase, IEnumerable<GridColumn>
    {
        private readonly ColumnView view;
        public GridColumnCollection(ColumnView view) { this.view = view; }
        public GridColumn this[int index] => (GridColumn)List[index];
        public GridColumn this[string fieldName] => ColumnByFieldName(fieldName);
        public GridColumn Add() { var c = new GridColumn(); Add(c); return c; }
        public void Add(GridColumn column)
        {
            column.view = view;
            var index = column.VisibleIndex;
            List.Add(column);
            if (index >= 0) view.Reindex(column, index);
        }
        public void AddRange(GridColumn[] columns) { foreach (var c in columns) Add(c); }
        public void Remove(GridColumn column) { if (column == null || !List.Contains(column)) return; view.Reindex(column, -1); List.Remove(column); column.view = null; }
        public GridColumn ColumnByFieldName(string fieldName) => this.FirstOrDefault(c => string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase));
        public GridColumn ColumnByName(string name) => this.FirstOrDefault(c => c.Name == name);
        public new IEnumerator<GridColumn> GetEnumerator() { foreach (GridColumn c in List) yield return c; }
    }

    public class GridColumnReadOnlyCollection : IEnumerable<GridColumn>
    {
        private readonly List<GridColumn> items;
        public GridColumnReadOnlyCollection(IEnumerable<GridColumn> items) { this.items = items.ToList(); }
        public int Count => items.Count;
        public GridColumn this[int index] => items[index];
        public IEnumerator<GridColumn> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => items.GetEnumerator();
    }

    public class GridColumnSortInfo
    {
        public GridColumnSortInfo() { }
        public GridColumnSortInfo(GridColumn column, ColumnSortOrder sortOrder) { Column = column; SortOrder = sortOrder; }
        public GridColumn Column { get; set; }
        public ColumnSortOrder SortOrder { get; set; }
    }
    public class GridColumnSortInfoCollection : List<GridColumnSortInfo>
    {
        /// <summary>
        /// The groupCount argument is ignored, so no column becomes grouped and the items are
        /// simply appended.
        /// </summary>
        public void AddRange(GridColumnSortInfo[] items, int groupCount) => AddRange(items);
    }
}

namespace DevExpress.XtraGrid.Views.Base
{
    public class CellValueChangedEventArgs : EventArgs
    {
        public CellValueChangedEventArgs(int rowHandle, GridColumn column, object value) { RowHandle = rowHandle; Column = column; Value = value; }
        public int RowHandle { get; }
        public GridColumn Column { get; }
        public object Value { get; }
    }
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);

    public class RowObjectEventArgs : EventArgs
    {
        public RowObjectEventArgs(int rowHandle, object row) { RowHandle = rowHandle; Row = row; }
        public int RowHandle { get; }
        public object Row { get; }
    }
    public delegate void RowObjectEventHandler(object sender, RowObjectEventArgs e);

    public class ColumnViewOptionsBehavior
    {
        public bool Editable { get; set; } = true;
        public bool ReadOnly { get; set; }
        public DefaultBoolean AllowAddRows { get; set; } = DefaultBoolean.Default;
        public DefaultBoolean AllowDeleteRows { get; set; } = DefaultBoolean.Default;
    }

    public abstract class BaseView : Component, ISupportInitialize, DevExpress.Utils.Serializing.IXtraSerializable
    {
        void DevExpress.Utils.Serializing.IXtraSerializable.OnStartSerializing() { }
        void DevExpress.Utils.Serializing.IXtraSerializable.OnEndSerializing() { }
        public GridControl GridControl { get; set; }
        public string Name { get; set; } = "";
        public object Tag { get; set; }
        public string ViewCaption { get; set; } = "";
        public bool IsDetailView => false;
        public virtual bool IsEditing => false;
        public virtual void CloseEditor() { }
        public virtual void RefreshData() { }
        protected internal virtual void OnDataSourceChanged() { }

        public void SaveLayoutToXml(string xmlFile) => SaveLayoutToXml(xmlFile, OptionsLayoutBase.FullLayout);
        /// <summary>
        /// The options argument is ignored in every overload. The XML written here is this stub's
        /// own simple form (Column elements and one property element), not the library's layout
        /// format, so a file saved by the real grid is unlikely to restore here.
        /// </summary>
        public void SaveLayoutToXml(string xmlFile, OptionsLayoutBase options) => WriteLayout().Save(xmlFile);
        public void RestoreLayoutFromXml(string xmlFile) => RestoreLayoutFromXml(xmlFile, OptionsLayoutBase.FullLayout);
        public void RestoreLayoutFromXml(string xmlFile, OptionsLayoutBase options) { using (var s = File.OpenRead(xmlFile)) ReadLayout(XDocument.Load(s)); }
        public void SaveLayoutToStream(Stream stream) => SaveLayoutToStream(stream, OptionsLayoutBase.FullLayout);
        public void SaveLayoutToStream(Stream stream, OptionsLayoutBase options) => WriteLayout().Save(stream);
        public void RestoreLayoutFromStream(Stream stream) => RestoreLayoutFromStream(stream, OptionsLayoutBase.FullLayout);
        public void RestoreLayoutFromStream(Stream stream, OptionsLayoutBase options) => ReadLayout(XDocument.Load(stream));
        protected virtual XDocument WriteLayout() => new XDocument(new XElement("XtraSerializer", new XAttribute("name", Name)));
        protected virtual void ReadLayout(XDocument layout) { }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>Rows by handle (the index in the grid's data source), columns, focus, selection and the open editor.</summary>
    public class ColumnView : BaseView
    {
        private readonly SortedSet<int> selected = new SortedSet<int>();
        private readonly Dictionary<object, Dictionary<string, object>> unboundValues = new Dictionary<object, Dictionary<string, object>>();
        private int focusedRowHandle = GridControl.InvalidRowHandle;
        private int lastRowCount = -1;

        public ColumnView() { Columns = new GridColumnCollection(this); }

        public GridColumnCollection Columns { get; }
        public GridColumnSortInfoCollection SortInfo { get; } = new GridColumnSortInfoCollection();
        protected ColumnViewOptionsBehavior optionsBehavior;
        public ColumnViewOptionsBehavior OptionsBehavior => optionsBehavior ?? (optionsBehavior = CreateOptionsBehavior());
        protected virtual ColumnViewOptionsBehavior CreateOptionsBehavior() => new ColumnViewOptionsBehavior();
        public string ActiveFilterString { get; set; } = "";
        public string FindFilterText { get; set; } = "";
        public bool IsFindPanelVisible { get; private set; }
        public void ShowFindPanel() => IsFindPanelVisible = true;
        public void ClearColumnsFilter() => ActiveFilterString = "";
        public void BeginUpdate() { }
        public void EndUpdate() { }
        public void BeginDataUpdate() { }
        public void EndDataUpdate() { }

        protected IList DataList => GridControl?.DataList;
        public int DataRowCount => DataList?.Count ?? 0;
        public virtual int RowCount => DataRowCount;
        public bool IsDataRow(int rowHandle) => rowHandle >= 0 && rowHandle < DataRowCount;
        public bool IsNewItemRow(int rowHandle) => rowHandle == GridControl.NewItemRowHandle;
        public bool IsValidRowHandle(int rowHandle) => IsDataRow(rowHandle) || IsNewItemRow(rowHandle);
        /// <summary>
        /// A row handle here is always the index in the data source. In the library, handles follow
        /// the view's sorted, grouped and filtered order, so they can differ from list indices.
        /// Sorting, grouping and filters are not applied in this stub.
        /// </summary>
        public int GetRowHandle(int listSourceIndex) => listSourceIndex >= 0 && listSourceIndex < DataRowCount ? listSourceIndex : GridControl.InvalidRowHandle;
        public int GetDataSourceRowIndex(int rowHandle) => IsDataRow(rowHandle) ? rowHandle : -1;
        public object GetRow(int rowHandle) => IsDataRow(rowHandle) ? DataList[rowHandle] : null;
        public object GetFocusedRow() => GetRow(FocusedRowHandle);
        public object GetDataRow(int rowHandle) => (GetRow(rowHandle) as DataRowView)?.Row;

        internal Type GetFieldType(string fieldName)
        {
            if (GridControl?.DataSource == null) return null;
            var p = ListBindingHelper.GetListItemProperties(GridControl.DataSource)?.Find(fieldName, true);
            return p == null ? null : Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
        }

        /// <summary>
        /// An unknown field name gets a temporary column, and a field that the row lacks is read
        /// from a per-view dictionary keyed by the row object; this dictionary is cleared whenever
        /// the data source changes.
        /// </summary>
        public object GetRowCellValue(int rowHandle, string fieldName) => GetRowCellValue(rowHandle, Columns.ColumnByFieldName(fieldName) ?? new GridColumn { FieldName = fieldName });
        public object GetRowCellValue(int rowHandle, GridColumn column)
        {
            var row = GetRow(rowHandle);
            if (row == null || column == null) return null;
            var p = TypeDescriptor.GetProperties(row).Find(column.FieldName, true);
            if (p != null) return p.GetValue(row);
            return unboundValues.TryGetValue(row, out var values) && values.TryGetValue(column.FieldName, out var v) ? v : null;
        }
        public object GetFocusedRowCellValue(GridColumn column) => GetRowCellValue(FocusedRowHandle, column);
        public object GetFocusedRowCellValue(string fieldName) => GetRowCellValue(FocusedRowHandle, fieldName);

        public void SetRowCellValue(int rowHandle, string fieldName, object value) => SetRowCellValue(rowHandle, Columns.ColumnByFieldName(fieldName) ?? new GridColumn { FieldName = fieldName }, value);
        public void SetRowCellValue(int rowHandle, GridColumn column, object value)
        {
            var row = GetRow(rowHandle);
            if (row == null || column == null) return;
            var p = TypeDescriptor.GetProperties(row).Find(column.FieldName, true);
            if (p != null) p.SetValue(row, value ?? DBNull.Value as object);
            else
            {
                if (!unboundValues.TryGetValue(row, out var values)) unboundValues[row] = values = new Dictionary<string, object>();
                values[column.FieldName] = value;
            }
            CellValueChanged?.Invoke(this, new CellValueChangedEventArgs(rowHandle, column, value));
        }
        public void SetFocusedRowCellValue(GridColumn column, object value) => SetRowCellValue(FocusedRowHandle, column, value);

        public int FocusedRowHandle
        {
            get => focusedRowHandle;
            set { if (focusedRowHandle == value) return; CloseEditor(); focusedRowHandle = value; FocusedRowChanged?.Invoke(this, EventArgs.Empty); }
        }
        public GridColumn FocusedColumn { get; set; }

        // Selection
        public int SelectedRowsCount => selected.Count;
        public int[] GetSelectedRows() => selected.ToArray();
        public void SelectRow(int rowHandle) { if (IsValidRowHandle(rowHandle) && selected.Add(rowHandle)) RaiseSelectionChanged(CollectionChangeAction.Add, rowHandle); }
        public void UnselectRow(int rowHandle) { if (selected.Remove(rowHandle)) RaiseSelectionChanged(CollectionChangeAction.Remove, rowHandle); }
        public void SelectAll() { for (int i = 0; i < DataRowCount; i++) selected.Add(i); RaiseSelectionChanged(CollectionChangeAction.Refresh, GridControl.InvalidRowHandle); }
        public void ClearSelection() { selected.Clear(); RaiseSelectionChanged(CollectionChangeAction.Refresh, GridControl.InvalidRowHandle); }
        public bool IsRowSelected(int rowHandle) => selected.Contains(rowHandle);
        private void RaiseSelectionChanged(CollectionChangeAction action, int row) => SelectionChanged?.Invoke(this, new SelectionChangedEventArgs(action, row));

        // Editor: ShowEditor opens the focused column's editor on the cell value; CloseEditor writes it back.
        public BaseEdit ActiveEditor { get; private set; }
        public override bool IsEditing => ActiveEditor != null;
        public void ShowEditor()
        {
            if (ActiveEditor != null || FocusedColumn == null || !IsValidRowHandle(FocusedRowHandle) || !OptionsBehavior.Editable) return;
            var editor = FocusedColumn.ColumnEdit?.CreateEditor() ?? new TextEdit();
            editor.EditValue = GetRowCellValue(FocusedRowHandle, FocusedColumn);
            ActiveEditor = editor;
            ShownEditor?.Invoke(this, EventArgs.Empty);
        }
        public override void CloseEditor()
        {
            var editor = ActiveEditor;
            if (editor == null) return;
            var e = new BaseContainerValidateEditorEventArgs(editor.EditValue);
            ValidatingEditor?.Invoke(this, e);
            if (!e.Valid || e.Cancel) return;
            ActiveEditor = null;
            if (!Equals(e.Value, GetRowCellValue(FocusedRowHandle, FocusedColumn))) SetRowCellValue(FocusedRowHandle, FocusedColumn, e.Value);
            HiddenEditor?.Invoke(this, EventArgs.Empty);
        }
        public void HideEditor() { if (ActiveEditor == null) return; ActiveEditor = null; HiddenEditor?.Invoke(this, EventArgs.Empty); }
        public bool UpdateCurrentRow()
        {
            CloseEditor();
            if (IsDataRow(FocusedRowHandle)) RowUpdated?.Invoke(this, new RowObjectEventArgs(FocusedRowHandle, GetRow(FocusedRowHandle)));
            return true;
        }
        /// <summary>
        /// The row is removed straight from the data source list with no confirmation or deletion
        /// events, then RowCountChanged fires if the count moved.
        /// </summary>
        public void DeleteRow(int rowHandle) { if (IsDataRow(rowHandle)) { DataList.RemoveAt(rowHandle); RefreshData(); } }

        /// <summary>Adds a row to the data source through the new item row, as typing in it does; raises InitNewRow.</summary>
        public void AddNewRow()
        {
            var list = DataList;
            if (list == null) return;
            // The new row is always appended, so focus moves to the last index (for example, a
            // list of 3 rows focuses handle 3), whatever NewItemRowPosition is set to.
            if (list is IBindingList bl && bl.AllowNew) bl.AddNew();
            else if (list is ICancelAddNew || !list.IsFixedSize)
            {
                var itemType = ListBindingHelper.GetListItemType(GridControl.DataSource);
                list.Add(Activator.CreateInstance(itemType));
            }
            FocusedRowHandle = list.Count - 1;
            InitNewRow?.Invoke(this, new InitNewRowEventArgs(FocusedRowHandle));
            RefreshData();
        }

        public override void RefreshData()
        {
            var count = DataRowCount;
            if (count != lastRowCount) { lastRowCount = count; RowCountChanged?.Invoke(this, EventArgs.Empty); }
        }

        /// <summary>Builds a column for each field of the data source when the view has none.</summary>
        protected internal override void OnDataSourceChanged()
        {
            selected.Clear();
            unboundValues.Clear();
            if (Columns.Count == 0 && GridControl?.DataSource != null) PopulateColumns();
            focusedRowHandle = DataRowCount > 0 ? 0 : GridControl.InvalidRowHandle;
            RefreshData();
        }
        public void PopulateColumns()
        {
            var props = ListBindingHelper.GetListItemProperties(GridControl.DataSource);
            var index = 0;
            foreach (PropertyDescriptor p in props)
            {
                if (!p.IsBrowsable || typeof(IList).IsAssignableFrom(p.PropertyType) && p.PropertyType != typeof(byte[])) continue;
                var caption = (GridControl.DataList as DataView)?.Table.Columns[p.Name]?.Caption ?? p.DisplayName;
                Columns.Add(new GridColumn { Name = "col" + p.Name, FieldName = p.Name, Caption = caption, VisibleIndex = index++ });
            }
        }

        public GridColumn GetVisibleColumn(int visibleIndex) => Columns.FirstOrDefault(c => c.Visible && c.VisibleIndex == visibleIndex);
        public GridColumnReadOnlyCollection VisibleColumns => new GridColumnReadOnlyCollection(Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex));

        /// <summary>Moves a column to a visible position (-1 hides it) and renumbers the visible columns 0, 1, 2...</summary>
        internal void Reindex(GridColumn column, int index)
        {
            var visible = Columns.Where(c => c.Visible && c != column).OrderBy(c => c.VisibleIndex).ToList();
            if (index >= 0) visible.Insert(Math.Min(index, visible.Count), column);
            else column.SetVisibleIndex(-1);
            for (int i = 0; i < visible.Count; i++) visible[i].SetVisibleIndex(i);
        }

        protected override XDocument WriteLayout()
        {
            var doc = base.WriteLayout();
            foreach (var c in Columns) doc.Root.Add(ColumnElement(c));
            doc.Root.Add(new XElement("property", new XAttribute("name", "ActiveFilterString"), ActiveFilterString));
            return doc;
        }

        public static XElement ColumnElement(GridColumn c) => new XElement("Column",
            new XAttribute("Name", c.Name), new XAttribute("FieldName", c.FieldName), new XAttribute("Caption", c.Caption),
            new XAttribute("VisibleIndex", c.VisibleIndex), new XAttribute("Width", c.Width), new XAttribute("GroupIndex", c.GroupIndex),
            new XAttribute("Fixed", c.Fixed), new XAttribute("UnboundType", c.UnboundType), new XAttribute("UnboundExpression", c.UnboundExpression));

        /// <summary>The columns become those of the layout: known ones keep their object, new ones are added, others removed.</summary>
        protected override void ReadLayout(XDocument layout)
        {
            var saved = layout.Root.Elements("Column").ToList();
            var names = new HashSet<string>(saved.Select(e => (string)e.Attribute("FieldName")), StringComparer.OrdinalIgnoreCase);
            foreach (var c in Columns.Where(c => !names.Contains(c.FieldName)).ToList()) Columns.Remove(c);
            foreach (var e in saved)
            {
                var c = Columns.ColumnByFieldName((string)e.Attribute("FieldName"));
                if (c == null) { c = new GridColumn { FieldName = (string)e.Attribute("FieldName") }; Columns.Add(c); }
                c.Name = (string)e.Attribute("Name");
                c.Caption = (string)e.Attribute("Caption");
                c.Width = (int)e.Attribute("Width");
                c.GroupIndex = (int)e.Attribute("GroupIndex");
                c.Fixed = (FixedStyle)Enum.Parse(typeof(FixedStyle), (string)e.Attribute("Fixed"));
                c.UnboundType = (UnboundColumnType)Enum.Parse(typeof(UnboundColumnType), (string)e.Attribute("UnboundType"));
                c.UnboundExpression = (string)e.Attribute("UnboundExpression");
            }
            foreach (var e in saved.OrderBy(e => (int)e.Attribute("VisibleIndex")))
                Columns.ColumnByFieldName((string)e.Attribute("FieldName")).VisibleIndex = (int)e.Attribute("VisibleIndex");
            var filter = layout.Root.Elements("property").FirstOrDefault(e => (string)e.Attribute("name") == "ActiveFilterString");
            if (filter != null) ActiveFilterString = filter.Value;
        }

        public event CellValueChangedEventHandler CellValueChanged;
        public event BaseContainerValidateEditorEventHandler ValidatingEditor;
        public event InitNewRowEventHandler InitNewRow;
        public event RowObjectEventHandler RowUpdated;
        public event EventHandler RowCountChanged;
        public event SelectionChangedEventHandler SelectionChanged;
        public event EventHandler FocusedRowChanged;
        public event EventHandler ShownEditor;
        public event EventHandler HiddenEditor;
    }
}

namespace DevExpress.XtraGrid.Views.Grid
{
    public enum GroupFooterShowMode { Hidden, VisibleIfExpanded, VisibleAlways }
    public enum NewItemRowPosition { None, Top, Bottom }
    public enum GridMultiSelectMode { RowSelect, CellSelect, CheckBoxRowSelect }
    public enum GridMenuType { User, Summary, Column, Group, Row }
    public enum DrawFocusRectStyle { None, CellFocus, RowFocus, RowFullFocus }

    public class InitNewRowEventArgs : EventArgs
    {
        public InitNewRowEventArgs(int rowHandle) { RowHandle = rowHandle; }
        public int RowHandle { get; }
    }

    public class GridOptionsBehavior : ColumnViewOptionsBehavior
    {
        public bool AllowIncrementalSearch { get; set; }
        public DefaultBoolean AllowPixelScrolling { get; set; }
        public bool AutoExpandAllGroups { get; set; }
        public bool AutoSelectAllInEditor { get; set; } = true;
    }
    public class GridOptionsView
    {
        public GroupFooterShowMode GroupFooterShowMode { get; set; } = GroupFooterShowMode.VisibleIfExpanded;
        public bool EnableAppearanceEvenRow { get; set; }
        public bool EnableAppearanceOddRow { get; set; }
        public NewItemRowPosition NewItemRowPosition { get; set; }
        public bool ColumnAutoWidth { get; set; } = true;
        public bool ShowGroupPanel { get; set; } = true;
        public bool RowAutoHeight { get; set; }
        public bool ShowViewCaption { get; set; }
        public DevExpress.XtraEditors.Controls.FilterButtonShowMode HeaderFilterButtonShowMode { get; set; }
        public bool ShowAutoFilterRow { get; set; }
        public bool ShowFooter { get; set; }
        public bool ShowIndicator { get; set; } = true;
    }
    public class GridOptionsSelection
    {
        public bool MultiSelect { get; set; }
        public GridMultiSelectMode MultiSelectMode { get; set; }
        public int CheckBoxSelectorColumnWidth { get; set; }
        public bool EnableAppearanceFocusedCell { get; set; } = true;
    }
    public class GridOptionsPrint
    {
        public bool AutoWidth { get; set; } = true;
        public bool EnableAppearanceEvenRow { get; set; }
        public bool EnableAppearanceOddRow { get; set; }
        public bool ExpandAllDetails { get; set; }
        public bool PrintHorzLines { get; set; } = true;
        public bool PrintVertLines { get; set; } = true;
        public bool UsePrintStyles { get; set; }
    }
    public class GridOptionsCustomization
    {
        public bool CustomizationFormSearchBoxVisible { get; set; }
        public bool AllowGroup { get; set; } = true;
        public bool AllowRowSizing { get; set; }
        public bool AllowSort { get; set; } = true;
    }
    public class GridOptionsFind { public int FindDelay { get; set; } = 1000; public bool AlwaysVisible { get; set; } }
    public class GridOptionsDetail { public bool EnableMasterViewMode { get; set; } = true; }
    public class GridOptionsFilter { public bool ShowAllTableValuesInFilterPopup { get; set; } public bool UseNewCustomFilterDialog { get; set; } }
    public class GridOptionsNavigation { public bool EnterMoveNextColumn { get; set; } public bool UseTabKey { get; set; } = true; }
    public class GridViewAppearances
    {
        public AppearanceObject HeaderPanel { get; } = new AppearanceObject();
        public AppearanceObject ViewCaption { get; } = new AppearanceObject();
        public AppearanceObject Row { get; } = new AppearanceObject();
        public AppearanceObject FocusedRow { get; } = new AppearanceObject();
    }
    public class GridViewPrintAppearances
    {
        public AppearanceObject EvenRow { get; } = new AppearanceObject();
        public AppearanceObject OddRow { get; } = new AppearanceObject();
        public AppearanceObject GroupRow { get; } = new AppearanceObject();
        public AppearanceObject HeaderPanel { get; } = new AppearanceObject();
        public AppearanceObject FooterPanel { get; } = new AppearanceObject();
        public AppearanceObject GroupFooter { get; } = new AppearanceObject();
        public AppearanceObject FilterPanel { get; } = new AppearanceObject();
        public AppearanceObject Row { get; } = new AppearanceObject();
    }

    public class PopupMenuShowingEventArgs : EventArgs
    {
        public PopupMenuShowingEventArgs(GridMenuType menuType, DevExpress.XtraGrid.Menu.GridViewMenu menu) { MenuType = menuType; Menu = menu; }
        public GridMenuType MenuType { get; }
        public DevExpress.XtraGrid.Menu.GridViewMenu Menu { get; set; }
        public bool Allow { get; set; } = true;
    }
    public delegate void PopupMenuShowingEventHandler(object sender, PopupMenuShowingEventArgs e);
    public delegate void InitNewRowEventHandler(object sender, InitNewRowEventArgs e);

    public class GridView : ColumnView
    {
        public GridView() { }
        public GridView(GridControl grid) { GridControl = grid; }
        public new GridOptionsBehavior OptionsBehavior => (GridOptionsBehavior)base.OptionsBehavior;
        protected override ColumnViewOptionsBehavior CreateOptionsBehavior() => new GridOptionsBehavior();
        public GridOptionsView OptionsView { get; } = new GridOptionsView();
        public GridOptionsSelection OptionsSelection { get; } = new GridOptionsSelection();
        public GridOptionsPrint OptionsPrint { get; } = new GridOptionsPrint();
        public GridOptionsCustomization OptionsCustomization { get; } = new GridOptionsCustomization();
        public GridOptionsFind OptionsFind { get; } = new GridOptionsFind();
        public GridOptionsDetail OptionsDetail { get; } = new GridOptionsDetail();
        public GridOptionsFilter OptionsFilter { get; } = new GridOptionsFilter();
        public GridOptionsNavigation OptionsNavigation { get; } = new GridOptionsNavigation();
        public GridViewAppearances Appearance { get; } = new GridViewAppearances();
        public GridViewPrintAppearances AppearancePrint { get; } = new GridViewPrintAppearances();
        public GridGroupSummaryItemCollection GroupSummary { get; } = new GridGroupSummaryItemCollection();
        public GridColumnReadOnlyCollection GroupedColumns => new GridColumnReadOnlyCollection(Columns.Where(c => c.GroupIndex >= 0).OrderBy(c => c.GroupIndex));
        public DrawFocusRectStyle FocusRectStyle { get; set; }
        public int RowHeight { get; set; } = -1;
        public bool Editable => OptionsBehavior.Editable && !OptionsBehavior.ReadOnly;
        /// <summary>
        /// Best fit, group expand and collapse, the unbound expression editor and the customization
        /// form are all empty here and change no state.
        /// </summary>
        public void BestFitColumns() { }
        public void ExpandAllGroups() { }
        public void CollapseAllGroups() { }
        public void ShowUnboundExpressionEditor(GridColumn column) { }
        public void ShowCustomization() { }
        /// <summary>
        /// Detail views are never created in this stub: this always returns null, and IsDetailView
        /// is always false.
        /// </summary>
        public ColumnView GetDetailView(int rowHandle, int relationIndex) => null;
        /// <summary>
        /// The point is ignored; the hit info always reports an invalid row handle and no column,
        /// unlike the library, which tests what lies under the point.
        /// </summary>
        public DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo CalcHitInfo(Point pt) => new DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo();
        public void ExportToXlsx(string filePath) => ExportToXlsx(filePath, null);
        /// <summary>Writes the visible columns and rows as a tab-separated table (there is no spreadsheet writer here).</summary>
        public void ExportToXlsx(string filePath, DevExpress.XtraPrinting.XlsxExportOptions options) => ExportTable(filePath, "\t");
        /// <summary>
        /// Only a bare table element is written, with headers from the visible columns' captions
        /// (or field names) and one row for each data source row in list order; there is no
        /// document wrapper or styling.
        /// </summary>
        public void ExportToHtml(string filePath)
        {
            using (var w = new StreamWriter(filePath))
            {
                var cols = VisibleColumns.ToList();
                w.Write("<table><tr>" + string.Concat(cols.Select(c => "<th>" + System.Net.WebUtility.HtmlEncode(c.ToString()) + "</th>")) + "</tr>");
                for (int r = 0; r < DataRowCount; r++)
                    w.Write("<tr>" + string.Concat(cols.Select(c => "<td>" + System.Net.WebUtility.HtmlEncode(Convert.ToString(GetRowCellValue(r, c))) + "</td>")) + "</tr>");
                w.Write("</table>");
            }
        }
        private void ExportTable(string filePath, string separator)
        {
            var cols = VisibleColumns.ToList();
            var lines = new List<string> { string.Join(separator, cols.Select(c => c.ToString())) };
            for (int r = 0; r < DataRowCount; r++) lines.Add(string.Join(separator, cols.Select(c => Convert.ToString(GetRowCellValue(r, c)))));
            File.WriteAllLines(filePath, lines);
        }
        public event PopupMenuShowingEventHandler PopupMenuShowing;
        public new event MouseEventHandler MouseDown;
        /// <summary>
        /// Nothing in the stub raises PopupMenuShowing or MouseDown by itself, since there is no
        /// mouse input; they fire only through these two methods.
        /// </summary>
        public void RaisePopupMenuShowing(PopupMenuShowingEventArgs e) => PopupMenuShowing?.Invoke(this, e);
        public void RaiseMouseDown(MouseEventArgs e) => MouseDown?.Invoke(this, e);
    }
}

namespace DevExpress.XtraGrid.Views.Grid.ViewInfo
{
    public class GridHitInfo
    {
        public int RowHandle { get; set; } = GridControl.InvalidRowHandle;
        public GridColumn Column { get; set; }
        public bool InRow { get; set; }
        public bool InRowCell { get; set; }
    }
}

namespace DevExpress.XtraGrid.Views.Grid.BehaviorSource
{
    public class StubGlyphBehaviorSourceForGridColumn { }
}

namespace DevExpress.XtraGrid.Menu
{
    public class GridViewMenu : DXPopupMenu
    {
        public GridViewMenu(GridView view) { View = view; }
        public GridView View { get; }
    }
    public class GridViewColumnMenu : GridViewMenu
    {
        public GridViewColumnMenu(GridView view, GridColumn column) : base(view) { Column = column; }
        public GridColumn Column { get; }
    }
}

namespace DevExpress.XtraGrid.Views.BandedGrid
{
    public class GridBandCollection : List<GridBand> { }
    public class GridBand
    {
        public string Caption { get; set; } = "";
        public string CustomizationCaption { get; set; } = "";
        public string ToolTip { get; set; } = "";
        public GridBandCollection Children { get; } = new GridBandCollection();
    }
    public class BandedGridColumnCollection : GridColumnCollection { public BandedGridColumnCollection(ColumnView view) : base(view) { } }
    public class BandedGridView : GridView { public GridBandCollection Bands { get; } = new GridBandCollection(); }
    public class AdvBandedGridView : BandedGridView { }
}

namespace DevExpress.XtraGrid.Views.WinExplorer
{
    public enum WinExplorerViewStyle { Default, ExtraLarge, Large, Medium, Small, Tiles, List, Content }
    public class WinExplorerViewColumns
    {
        public GridColumn TextColumn { get; set; }
        public GridColumn GroupColumn { get; set; }
        public GridColumn DescriptionColumn { get; set; }
    }
    public class WinExplorerViewOptionsStubGlyphs
    {
        public bool AllowStubGlyphs { get; set; }
        public DevExpress.Utils.Drawing.GlyphTextCaseMode CaseMode { get; set; }
        public DevExpress.Utils.Drawing.GlyphTextSymbolCount LetterCount { get; set; }
    }
    public class WinExplorerViewOptionsView
    {
        public bool AllowHtmlText { get; set; }
        public bool ShowViewCaption { get; set; }
        public WinExplorerViewStyle Style { get; set; }
    }
    public class WinExplorerViewOptionsBehavior : ColumnViewOptionsBehavior { }
    public class WinExplorerViewRow { public int RowHandle { get; set; } }
    public class WinExplorerItemViewInfo
    {
        public WinExplorerItemViewInfo(int rowHandle) { Row = new WinExplorerViewRow { RowHandle = rowHandle }; }
        public bool IsGroupItem { get; set; }
        public WinExplorerViewRow Row { get; }
    }
    public class WinExplorerViewItemDoubleClickEventArgs : EventArgs
    {
        public WinExplorerViewItemDoubleClickEventArgs(WinExplorerItemViewInfo itemInfo) { ItemInfo = itemInfo; }
        public WinExplorerItemViewInfo ItemInfo { get; }
    }
    public delegate void WinExplorerViewItemDoubleClickEventHandler(object sender, WinExplorerViewItemDoubleClickEventArgs e);

    public class WinExplorerView : ColumnView
    {
        public new WinExplorerViewOptionsBehavior OptionsBehavior => (WinExplorerViewOptionsBehavior)base.OptionsBehavior;
        protected override ColumnViewOptionsBehavior CreateOptionsBehavior() => new WinExplorerViewOptionsBehavior();
        public WinExplorerViewColumns ColumnSet { get; } = new WinExplorerViewColumns();
        public WinExplorerViewOptionsStubGlyphs OptionsStubGlyphs { get; } = new WinExplorerViewOptionsStubGlyphs();
        public WinExplorerViewOptionsView OptionsView { get; } = new WinExplorerViewOptionsView();
        public int GroupCount { get; set; }
        public event WinExplorerViewItemDoubleClickEventHandler ItemDoubleClick;
        /// <summary>Raises ItemDoubleClick for a row, as a double click on its item does.</summary>
        public void PerformItemDoubleClick(int rowHandle) => ItemDoubleClick?.Invoke(this, new WinExplorerViewItemDoubleClickEventArgs(new WinExplorerItemViewInfo(rowHandle)));
    }
}
