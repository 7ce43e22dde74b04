// Stand-in for the other DevExpress suites the library names: TreeList, PivotGrid, Charts, RichEdit, VerticalGrid, Wizard,
// printing and reports, wait forms and layout serialization. Plain holders of values; nothing is drawn, printed or rendered.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Linq;
using DevExpress.Utils;
using DevExpress.XtraEditors;

namespace DevExpress.XtraTreeList
{
    public enum TreeListNewItemRowPosition { None, Top, Bottom }
    public class TreeListOptionsBehavior { public bool Editable { get; set; } = true; public bool ReadOnly { get; set; } }
    public class TreeListOptionsView { public TreeListNewItemRowPosition NewItemRowPosition { get; set; } }
    public class OptionsLayoutTreeList : OptionsLayoutBase
    {
        public bool AddNewColumns { get; set; } = true;
        public bool RemoveOldColumns { get; set; } = true;
        public bool StoreAppearance { get; set; }
        public bool StoreAllOptions { get; set; }
        public bool StoreColumnsLayout { get; set; } = true;
        public bool StoreDataSettings { get; set; } = true;
        public bool StoreAllColumnsOptions { get; set; }
    }

    /// <summary>Keeps columns and options; the layout written is the list of columns.</summary>
    public class TreeList : Control, ISupportInitialize, DevExpress.XtraPrinting.IPrintable
    {
        public DevExpress.XtraTreeList.Columns.TreeListColumnCollection Columns { get; } = new DevExpress.XtraTreeList.Columns.TreeListColumnCollection();
        public TreeListOptionsBehavior OptionsBehavior { get; } = new TreeListOptionsBehavior();
        public TreeListOptionsView OptionsView { get; } = new TreeListOptionsView();
        public object DataSource { get; set; }
        public BaseEdit ActiveEditor { get; set; }
        public string FindFilterText { get; set; } = "";
        public bool IsFindPanelVisible { get; private set; }
        public void ShowFindPanel() => IsFindPanelVisible = true;
        public void FilterNodes() { }
        public void CloseEditor() { }
        public void BeginUpdate() { }
        public void EndUpdate() { }
        /// <summary>
        /// Writes a plain text file with one column caption per line and ignores the options,
        /// unlike DevExpress, which writes an XLSX workbook of the tree's data.
        /// </summary>
        public void ExportToXlsx(string filePath, DevExpress.XtraPrinting.XlsxExportOptions options) => File.WriteAllLines(filePath, Columns.Select(c => c.Caption));
        /// <summary>
        /// Only field name, caption and visibility are stored, and the OptionsLayoutBase argument
        /// of the overloads below is ignored, unlike DevExpress, which stores more of the layout
        /// and uses those options to choose what to store.
        /// </summary>
        private XDocument Layout() => new XDocument(new XElement("XtraSerializer", Columns.Select(c => new XElement("Column", new XAttribute("FieldName", c.FieldName), new XAttribute("Caption", c.Caption), new XAttribute("Visible", c.Visible)))));
        /// <summary>
        /// Columns are matched by FieldName; saved entries with no matching column are skipped, and
        /// only caption and visibility are restored.
        /// </summary>
        private void Read(XDocument doc)
        {
            foreach (var e in doc.Root.Elements("Column"))
            {
                var c = Columns.FirstOrDefault(x => x.FieldName == (string)e.Attribute("FieldName"));
                if (c != null) { c.Caption = (string)e.Attribute("Caption"); c.Visible = (bool)e.Attribute("Visible"); }
            }
        }
        public void SaveLayoutToXml(string xmlFile) => Layout().Save(xmlFile);
        public void SaveLayoutToXml(string xmlFile, OptionsLayoutBase options) => Layout().Save(xmlFile);
        public void RestoreLayoutFromXml(string xmlFile) => Read(XDocument.Load(xmlFile));
        public void RestoreLayoutFromXml(string xmlFile, OptionsLayoutBase options) => Read(XDocument.Load(xmlFile));
        public void SaveLayoutToStream(Stream stream) => Layout().Save(stream);
        public void SaveLayoutToStream(Stream stream, OptionsLayoutBase options) => Layout().Save(stream);
        public void RestoreLayoutFromStream(Stream stream) => Read(XDocument.Load(stream));
        public void RestoreLayoutFromStream(Stream stream, OptionsLayoutBase options) => Read(XDocument.Load(stream));
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraTreeList.Columns
{
    public class TreeListColumn
    {
        public string FieldName { get; set; } = "";
        public string Caption { get; set; } = "";
        public string CustomizationCaption { get; set; } = "";
        public string ToolTip { get; set; } = "";
        public bool Visible { get; set; } = true;
        public DevExpress.XtraGrid.Columns.OptionsColumnEditForm OptionsEditForm { get; } = new DevExpress.XtraGrid.Columns.OptionsColumnEditForm();
    }
    public class TreeListColumnCollection : List<TreeListColumn> { }
}

namespace DevExpress.XtraPivotGrid
{
    public class PivotGridFieldToolTips { public string HeaderText { get; set; } = ""; public string ValueText { get; set; } = ""; }
    public class PivotGridField
    {
        public string FieldName { get; set; } = "";
        public string Caption { get; set; } = "";
        public FormatInfo CellFormat { get; } = new FormatInfo();
        public FormatInfo GrandTotalCellFormat { get; } = new FormatInfo();
        public FormatInfo TotalCellFormat { get; } = new FormatInfo();
        public FormatInfo TotalValueFormat { get; } = new FormatInfo();
        public FormatInfo ValueFormat { get; } = new FormatInfo();
        public PivotGridFieldToolTips ToolTips { get; } = new PivotGridFieldToolTips();
    }
    public class PivotGridFieldCollection : List<PivotGridField> { }
    public class PivotGridOptionsLayout : OptionsLayoutGrid { }

    public class PivotGridControl : Control, ISupportInitialize, DevExpress.XtraPrinting.IPrintable
    {
        public PivotGridFieldCollection Fields { get; } = new PivotGridFieldCollection();
        public object DataSource { get; set; }
        public void CloseEditor() { }
        public void BeginUpdate() { }
        public void EndUpdate() { }
        /// <summary>
        /// Writes a plain text file with one field caption per line, unlike DevExpress, which
        /// writes an XLSX workbook of the pivot data.
        /// </summary>
        public void ExportToXlsx(string filePath, DevExpress.XtraPrinting.XlsxExportOptions options) => File.WriteAllLines(filePath, Fields.Select(f => f.Caption));
        /// <summary>
        /// Only field name and caption are stored, and the options argument of the overloads below
        /// is ignored, unlike DevExpress, which uses those options.
        /// </summary>
        private XDocument Layout() => new XDocument(new XElement("XtraSerializer", Fields.Select(f => new XElement("Field", new XAttribute("FieldName", f.FieldName), new XAttribute("Caption", f.Caption)))));
        private void Read(XDocument doc)
        {
            foreach (var e in doc.Root.Elements("Field"))
            {
                var f = Fields.FirstOrDefault(x => x.FieldName == (string)e.Attribute("FieldName"));
                if (f != null) f.Caption = (string)e.Attribute("Caption");
            }
        }
        public void SaveLayoutToXml(string xmlFile) => Layout().Save(xmlFile);
        public void SaveLayoutToXml(string xmlFile, OptionsLayoutBase options) => Layout().Save(xmlFile);
        public void RestoreLayoutFromXml(string xmlFile) => Read(XDocument.Load(xmlFile));
        public void RestoreLayoutFromXml(string xmlFile, OptionsLayoutBase options) => Read(XDocument.Load(xmlFile));
        public void SaveLayoutToStream(Stream stream) => Layout().Save(stream);
        public void SaveLayoutToStream(Stream stream, OptionsLayoutBase options) => Layout().Save(stream);
        public void RestoreLayoutFromStream(Stream stream) => Read(XDocument.Load(stream));
        public void RestoreLayoutFromStream(Stream stream, OptionsLayoutBase options) => Read(XDocument.Load(stream));
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraCharts
{
    /// <summary>Keeps its data source; the saved chart layout is an empty document.</summary>
    public class ChartControl : Control, ISupportInitialize
    {
        public object DataSource { get; set; }
        public void SaveToFile(string path) => new XDocument(new XElement("Chart")).Save(path);
        public void SaveToStream(Stream stream) => new XDocument(new XElement("Chart")).Save(stream);
        /// <summary>
        /// The file is parsed and then discarded, so the chart is left unchanged, unlike
        /// DevExpress, which restores the chart from the saved layout.
        /// </summary>
        public void LoadFromFile(string path) => XDocument.Load(path);
        public void LoadFromStream(Stream stream) => XDocument.Load(stream);
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraRichEdit
{
    public enum DocumentCapability { Default, Disabled, Enabled, Hidden }
    public enum DocumentFormat { Undefined, PlainText, Rtf, Html, OpenXml }
    public enum RichEditViewType { PrintLayout, Draft, Simple }

    public class NumberingOptions
    {
        public DocumentCapability Bulleted { get; set; }
        public DocumentCapability MultiLevel { get; set; }
        public DocumentCapability Simple { get; set; }
    }
    public class DocumentCapabilitiesOptions
    {
        public NumberingOptions Numbering { get; } = new NumberingOptions();
        public DocumentCapability Bookmarks { get; set; }
        public DocumentCapability CharacterFormatting { get; set; }
        public DocumentCapability CharacterStyle { get; set; }
        public DocumentCapability FloatingObjects { get; set; }
        public DocumentCapability Hyperlinks { get; set; }
        public DocumentCapability InlinePictures { get; set; }
        public DocumentCapability ParagraphFormatting { get; set; }
        public DocumentCapability ParagraphStyle { get; set; }
        public DocumentCapability ParagraphTabs { get; set; }
        public DocumentCapability Sections { get; set; }
        public DocumentCapability TableStyle { get; set; }
        public DocumentCapability Tables { get; set; }
    }
    public class RichEditBehaviorOptions { public DocumentCapability ShowPopupMenu { get; set; } public DocumentCapability Touch { get; set; } }
    public class RichEditControlOptionsBase
    {
        public DocumentCapabilitiesOptions DocumentCapabilities { get; } = new DocumentCapabilitiesOptions();
        public RichEditBehaviorOptions Behavior { get; } = new RichEditBehaviorOptions();
    }
    public class RichEditControl : RichTextBox
    {
        private readonly List<Keys> removed = new List<Keys>();
        public RichEditControlOptionsBase Options { get; } = new RichEditControlOptionsBase();
        public RichEditViewType ActiveViewType { get; set; }
        /// <summary>
        /// Only records the key combination; the RichTextBox base still reacts to it, unlike
        /// DevExpress, where the shortcut stops working.
        /// </summary>
        public void RemoveShortcutKey(Keys key, Keys modifier) => removed.Add(key | modifier);
    }
}

namespace DevExpress.XtraRichEdit.Export
{
    public class PlainTextDocumentExporterOptions { public bool ExportBulletsAndNumbering { get; set; } = true; }
}

namespace DevExpress.XtraVerticalGrid.Rows
{
    public class RowProperties { public string Caption { get; set; } = ""; public string ToolTip { get; set; } = ""; public string FieldName { get; set; } = ""; }
    public class MultiEditorRowProperties : RowProperties { }
    public class MultiEditorRowPropertiesCollection : List<MultiEditorRowProperties> { }
    public class BaseRow
    {
        public RowProperties Properties { get; protected set; } = new RowProperties();
        public bool Visible { get; set; } = true;
        public VGridRows ChildRows { get; } = new VGridRows();
    }
    public class EditorRow : BaseRow { }
    public class MultiEditorRow : BaseRow { public MultiEditorRowPropertiesCollection PropertiesCollection { get; } = new MultiEditorRowPropertiesCollection(); }
    public class VGridRows : List<BaseRow> { }
    public abstract class RowOperation
    {
        public abstract void Execute(BaseRow row);
        public virtual bool NeedsVisitChildren(BaseRow row) => true;
    }
}

namespace DevExpress.XtraVerticalGrid
{
    using DevExpress.XtraVerticalGrid.Rows;
    public class VGridOptionsBehavior { public bool Editable { get; set; } = true; }
    public class VGridControl : Control, ISupportInitialize
    {
        public VGridRows Rows { get; } = new VGridRows();
        public VGridOptionsBehavior OptionsBehavior { get; } = new VGridOptionsBehavior();
        public void BeginUpdate() { }
        public void EndUpdate() { }
        /// <summary>Runs the operation on every row, and on child rows when it asks for them.</summary>
        public void RowsIterator_DoOperation(RowOperation op) => Visit(Rows, op);
        private static void Visit(VGridRows rows, RowOperation op)
        {
            foreach (var r in rows) { op.Execute(r); if (op.NeedsVisitChildren(r)) Visit(r.ChildRows, op); }
        }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraWizard
{
    public class WizardPage : Panel { public string DescriptionText { get; set; } = ""; }
    public class BaseWelcomeWizardPage : WizardPage { public string ProceedText { get; set; } = ""; }
    public class WelcomeWizardPage : BaseWelcomeWizardPage { public string IntroductionText { get; set; } = ""; }
    public class CompletionWizardPage : BaseWelcomeWizardPage { public string FinishText { get; set; } = ""; }
    public class WizardPageCollection : List<WizardPage> { }
    public class WizardControl : Control
    {
        public WizardPageCollection Pages { get; } = new WizardPageCollection();
        public string CancelText { get; set; } = "";
        public string FinishText { get; set; } = "";
        public string HelpText { get; set; } = "";
        public string NextText { get; set; } = "";
        public string PreviousText { get; set; } = "";
    }
}

namespace DevExpress.XtraWaitForm
{
    public class ProgressPanel : Control
    {
        public string Caption { get; set; } = "";
        public string Description { get; set; } = "";
        public string ToolTip { get; set; } = "";
        public string ToolTipTitle { get; set; } = "";
        public SuperToolTip SuperTip { get; set; }
    }
}

namespace DevExpress.XtraWaitForm
{
    public class WaitForm : XtraForm
    {
        public virtual void SetCaption(string caption) => Text = caption;
        public virtual void SetDescription(string description) { }
    }
}

namespace DevExpress.XtraSplashScreen
{
    /// <summary>Shows one wait form at a time, modeless.</summary>
    public static class SplashScreenManager
    {
        private static Form current;
        /// <summary>
        /// The form is created and shown modeless on the calling thread, unlike DevExpress, which
        /// shows wait forms on a separate thread.
        /// </summary>
        public static void ShowForm(Type formType)
        {
            CloseForm();
            current = (Form)Activator.CreateInstance(formType);
            current.Show();
        }
        public static void CloseForm()
        {
            current?.Close();
            current?.Dispose();
            current = null;
        }
    }
}

namespace DevExpress.XtraPrinting
{
    public enum TextExportMode { Value, Text }
    public enum BrickAlignment { None, Near, Center, Far }

    public interface IPrintable { }

    public class XlsxExportOptions
    {
        public TextExportMode TextExportMode { get; set; }
        public bool ExportHyperlinks { get; set; } = true;
    }

    public class Document { public float AutoFitToPagesWidth { get; set; } }
    public class PrintingSystemBase : Component { public Document Document { get; } = new Document(); }
    public class PrintingSystem : PrintingSystemBase { }

    public class PageArea
    {
        public List<string> Content { get; } = new List<string>();
        public BrickAlignment LineAlignment { get; set; }
    }
    public class PageHeaderArea : PageArea { }
    public class PageFooterArea : PageArea { }
    public class PageHeaderFooter
    {
        public PageHeaderArea Header { get; } = new PageHeaderArea();
        public PageFooterArea Footer { get; } = new PageFooterArea();
    }

    /// <summary>Keeps the page settings; CreateDocument makes no pages (there is no print engine).</summary>
    public class PrintableComponentLink : Component
    {
        public PrintableComponentLink(PrintingSystemBase ps) { PrintingSystem = ps as PrintingSystem ?? new PrintingSystem(); }
        public IPrintable Component { get; set; }
        public bool Landscape { get; set; }
        public System.Drawing.Printing.Margins Margins { get; set; } = new System.Drawing.Printing.Margins();
        public DevExpress.Drawing.Printing.DXPaperKind PaperKind { get; set; }
        public PageHeaderFooter PageHeaderFooter { get; } = new PageHeaderFooter();
        public PrintingSystem PrintingSystem { get; }
        public PrintingSystemBase PrintingSystemBase => PrintingSystem;
        public void CreateDocument() { }
    }
}

namespace DevExpress.XtraPrinting.Localization
{
    public enum PreviewStringId { PageInfo_PageNumberOfTotal }
    public class PreviewLocalizer
    {
        public static PreviewLocalizer Active { get; set; } = new PreviewLocalizer();
        public virtual string GetLocalizedString(PreviewStringId id) => id == PreviewStringId.PageInfo_PageNumberOfTotal ? "[Page # of Pages #]" : id.ToString();
    }
}

namespace DevExpress.XtraPrinting.Preview
{
    public class PrintPreviewRibbonFormEx : XtraForm { public DevExpress.XtraPrinting.PrintingSystem PrintingSystem { get; set; } }
}

namespace DevExpress.XtraReports.UI
{
    /// <summary>A report whose layout is kept as XML text.</summary>
    public class XtraReport : Component, DevExpress.XtraPrinting.IPrintable
    {
        public string Name { get; set; } = "";
        public string LayoutXml { get; set; } = "<XtraReport />";
        public void SaveLayout(string fileName) => File.WriteAllText(fileName, LayoutXml);
        public void SaveLayout(Stream stream) { var w = new StreamWriter(stream); w.Write(LayoutXml); w.Flush(); }
        public void SaveLayoutToXml(string fileName) => File.WriteAllText(fileName, LayoutXml);
        public void SaveLayoutToXml(Stream stream) => SaveLayout(stream);
        public static XtraReport FromFile(string path, bool loadState) => new XtraReport { LayoutXml = File.ReadAllText(path) };
        public void LoadLayout(string fileName) => LayoutXml = File.ReadAllText(fileName);
    }
}

namespace DevExpress.XtraReports.UserDesigner
{
    using DevExpress.XtraReports.UI;

    public enum ReportCommand { None, NewReport, OpenFile, SaveFile, SaveFileAs, SaveAll, Closing, Exit }
    public enum ReportState { None, Opening, Opened, Changed, Saved }

    public interface ICommandHandler
    {
        void HandleCommand(ReportCommand command, object[] args);
        bool CanHandleCommand(ReportCommand command, ref bool useNextHandler);
    }

    public class XRDesignPanel : Control
    {
        public XtraReport Report { get; private set; }
        public ReportState ReportState { get; set; }
        public string FileName { get; set; } = "";
        public void OpenReport(XtraReport report) { Report = report; ReportState = ReportState.Opened; }
        public void SaveReport(string fileName) { Report?.SaveLayout(fileName); FileName = fileName; }
        public void CloseReport() { Report = null; ReportState = ReportState.None; }
        internal List<ICommandHandler> Handlers { get; } = new List<ICommandHandler>();
        public void AddCommandHandler(ICommandHandler handler) => Handlers.Add(handler);
        /// <summary>Hands the command to the first handler that takes it.</summary>
        public void ExecCommand(ReportCommand command)
        {
            foreach (var h in Handlers)
            {
                var next = false;
                if (h.CanHandleCommand(command, ref next)) { h.HandleCommand(command, new object[0]); if (!next) return; }
            }
        }
    }

    public class DesignerLoadedEventArgs : EventArgs
    {
        public DesignerLoadedEventArgs(System.ComponentModel.Design.IDesignerHost host) { DesignerHost = host; }
        public System.ComponentModel.Design.IDesignerHost DesignerHost { get; }
    }
    public delegate void DesignerLoadedEventHandler(object sender, DesignerLoadedEventArgs e);

    public class XRDesignMdiController : Component
    {
        private readonly List<ICommandHandler> handlers = new List<ICommandHandler>();
        public XRDesignPanel ActiveDesignPanel { get; private set; }
        public event DesignerLoadedEventHandler DesignPanelLoaded;
        public void AddCommandHandler(ICommandHandler handler) { handlers.Add(handler); ActiveDesignPanel?.AddCommandHandler(handler); }
        public XRDesignPanel OpenReport(XtraReport report)
        {
            ActiveDesignPanel = new XRDesignPanel();
            foreach (var h in handlers) ActiveDesignPanel.AddCommandHandler(h);
            ActiveDesignPanel.OpenReport(report);
            // The event is raised with a null DesignerHost, unlike DevExpress, which passes the
            // designer host of the loaded panel.
            DesignPanelLoaded?.Invoke(ActiveDesignPanel, new DesignerLoadedEventArgs(null));
            return ActiveDesignPanel;
        }
    }

    public class XRDesignRibbonForm : XtraForm
    {
        public XRDesignMdiController DesignMdiController { get; } = new XRDesignMdiController();
        public void OpenReport(XtraReport report) => DesignMdiController.OpenReport(report);
    }
}

namespace DevExpress.Utils.Serializing
{
    public enum XtraSerializationFlags { None = 0, Collection = 1, Cached = 2 }
    public class XtraSerializableProperty : Attribute { }

    public interface IXtraSerializable
    {
        void OnStartSerializing();
        void OnEndSerializing();
    }

    /// <summary>Writes collected properties as &lt;property name=".."&gt; elements; a column collection as Column elements.</summary>
    public class XmlXtraSerializer
    {
        public void Serialize(Stream stream, DevExpress.Utils.Serializing.Helpers.XtraPropertyInfoCollection props, string appName)
        {
            var root = new XElement("XtraSerializer", new XAttribute("version", "1.0"), new XAttribute("application", appName));
            foreach (var p in props)
            {
                if (p.Value is DevExpress.XtraGrid.Columns.GridColumnCollection cols) foreach (var c in cols) root.Add(DevExpress.XtraGrid.Views.Base.ColumnView.ColumnElement(c));
                else root.Add(new XElement("property", new XAttribute("name", p.Name), Convert.ToString(p.Value)));
            }
            new XDocument(root).Save(stream);
        }
    }
}

namespace DevExpress.Utils.Serializing.Helpers
{
    using DevExpress.Utils.Serializing;

    public class XtraPropertyInfo
    {
        public XtraPropertyInfo(string name, Type type, object value) { Name = name; PropertyType = type; Value = value; }
        public string Name { get; }
        public Type PropertyType { get; }
        public object Value { get; }
    }
    public class XtraPropertyInfoCollection : List<XtraPropertyInfo> { }

    public class SerializablePropertyDescriptorPair
    {
        public SerializablePropertyDescriptorPair(PropertyDescriptor property, XtraSerializableProperty attribute) { Property = property; Attribute = attribute; }
        public PropertyDescriptor Property { get; }
        public XtraSerializableProperty Attribute { get; }
    }

    /// <summary>Reads the value of one property of an object into a property list.</summary>
    public class SerializeHelper
    {
        private readonly object root;
        public SerializeHelper(object root) { this.root = root; }
        /// <summary>
        /// Any non-null property descriptor gets a new attribute whether or not the property
        /// carries XtraSerializableProperty, unlike DevExpress, which reads the attribute from the
        /// property.
        /// </summary>
        internal XtraSerializableProperty GetXtraSerializableProperty(object obj, PropertyDescriptor prop) => prop == null ? null : new XtraSerializableProperty();
        internal void SerializeProperty(XtraPropertyInfoCollection store, object obj, SerializablePropertyDescriptorPair pair, XtraSerializationFlags parentFlags, object options)
        {
            if (pair?.Property == null) return;
            store.Add(new XtraPropertyInfo(pair.Property.Name, pair.Property.PropertyType, pair.Property.GetValue(obj)));
        }
    }
}
