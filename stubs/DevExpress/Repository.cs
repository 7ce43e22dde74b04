// Stand-in for DevExpress.XtraEditors.Repository: the settings objects of the editors, plain stored values.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Mask;

namespace DevExpress.XtraEditors.Repository
{
    public class RepositoryItem : Component, ISupportInitialize
    {
        public string Name { get; set; } = "";
        public bool ReadOnly { get; set; }
        public bool AutoHeight { get; set; } = true;
        public bool AllowHtmlDraw { get; set; }
        public object Tag { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public FormatInfo DisplayFormat { get; } = new FormatInfo();
        public FormatInfo EditFormat { get; } = new FormatInfo();
        public event EventHandler EditValueChanged;
        public event EventHandler Click;
        internal void RaiseEditValueChanged(object editor) => EditValueChanged?.Invoke(editor, EventArgs.Empty);
        public void PerformClick(object editor) => Click?.Invoke(editor, EventArgs.Empty);
        /// <summary>An editor that uses these settings (what a grid cell opens).</summary>
        public virtual BaseEdit CreateEditor() => new TextEdit();
        public void BeginInit() { }
        public void EndInit() { }
        public void BeginUpdate() { }
        public void EndUpdate() { }
    }

    public class RepositoryItemCollection : List<RepositoryItem> { }

    public class RepositoryItemTextEdit : RepositoryItem
    {
        public int MaxLength { get; set; }
        public MaskProperties Mask { get; } = new MaskProperties();
        public string NullValuePrompt { get; set; } = "";
        public bool NullValuePromptShowForEmptyValue { get; set; }
        public string NullText { get; set; } = "";
        public AppearanceObject AppearanceFocused { get; } = new AppearanceObject();
        public AppearanceObject AppearanceReadOnly { get; } = new AppearanceObject();
    }

    public class RepositoryItemMemoEdit : RepositoryItemTextEdit
    {
        public bool AcceptsTab { get; set; }
        public bool AcceptsReturn { get; set; } = true;
        public override BaseEdit CreateEditor() => new MemoEdit();
    }

    public class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        public RepositoryItemButtonEdit() { Buttons.Add(new EditorButton()); }
        public EditorButtonCollection Buttons { get; } = new EditorButtonCollection();
        public TextEditStyles TextEditStyle { get; set; }
        public event ButtonPressedEventHandler ButtonClick;
        internal void RaiseButtonClick(object editor, ButtonPressedEventArgs e) => ButtonClick?.Invoke(editor, e);
        public override BaseEdit CreateEditor() => new ButtonEdit();
    }

    public class RepositoryItemHyperLinkEdit : RepositoryItemTextEdit
    {
        public bool SingleClick { get; set; }
        public Image Image { get; set; }
        public HorzAlignment ImageAlignment { get; set; }
        public string Caption { get; set; } = "";
        public event OpenLinkEventHandler OpenLink;
        /// <summary>Raises OpenLink, as a click on the link does.</summary>
        public void PerformOpenLink(object editor, object editValue) => OpenLink?.Invoke(editor, new OpenLinkEventArgs(editValue));
    }

    public class RepositoryItemPopupBase : RepositoryItemButtonEdit
    {
        public PopupWidthMode PopupWidthMode { get; set; }
        public bool ShowClearButton { get; set; }
    }

    public class RepositoryItemComboBox : RepositoryItemPopupBase
    {
        public ComboBoxItemCollection Items { get; } = new ComboBoxItemCollection();
        /// <summary>
        /// RepositoryItemImageComboBox inherits this override, so it creates a ComboBoxEdit here,
        /// unlike DevExpress, which creates an ImageComboBoxEdit.
        /// </summary>
        public override BaseEdit CreateEditor() => new ComboBoxEdit();
    }

    public class RepositoryItemImageComboBox : RepositoryItemComboBox
    {
        public new ImageComboBoxItemCollection Items { get; } = new ImageComboBoxItemCollection();
    }

    public class RepositoryItemSpinEdit : RepositoryItemButtonEdit
    {
        public bool AllowNullInput { get; set; }
        public bool IsFloatValue { get; set; } = true;
        public decimal MaxValue { get; set; }
        public decimal MinValue { get; set; }
        public override BaseEdit CreateEditor() => new SpinEdit();
    }

    public class RepositoryItemPopupBaseAutoSearchEdit : RepositoryItemPopupBase { }

    public class RepositoryItemLookUpEditBase : RepositoryItemPopupBaseAutoSearchEdit
    {
        public object DataSource { get; set; }
        public string DisplayMember { get; set; } = "";
        public string ValueMember { get; set; } = "";
        public BestFitMode BestFitMode { get; set; }
    }

    public class RepositoryItemLookUpEdit : RepositoryItemLookUpEditBase
    {
        public LookUpColumnInfoCollection Columns { get; } = new LookUpColumnInfoCollection();
        public override BaseEdit CreateEditor() => new LookUpEdit();
    }

    /// <summary>
    /// CreateEditor is not overridden, so this item (and not its search subclass) creates a
    /// ButtonEdit, unlike DevExpress, which creates a GridLookUpEdit.
    /// </summary>
    public class RepositoryItemGridLookUpEdit : RepositoryItemLookUpEditBase
    {
        public DevExpress.XtraGrid.Views.Grid.GridView View { get; set; } = new DevExpress.XtraGrid.Views.Grid.GridView();
        public DevExpress.XtraGrid.Views.Grid.GridView PopupView { get => View; set => View = value; }
    }

    public class RepositoryItemSearchLookUpEdit : RepositoryItemGridLookUpEdit
    {
        public override BaseEdit CreateEditor() => new SearchLookUpEdit();
    }

    public class RepositoryItemCheckEdit : RepositoryItem
    {
        public override BaseEdit CreateEditor() => new CheckEdit();
    }

    /// <summary>
    /// Inherits CreateEditor, so it creates a CheckEdit, unlike DevExpress, which creates a
    /// ToggleSwitch.
    /// </summary>
    public class RepositoryItemToggleSwitch : RepositoryItemCheckEdit
    {
        public string OnText { get; set; } = "";
        public string OffText { get; set; } = "";
    }

    /// <summary>
    /// This item, RepositoryItemTrackBar and RepositoryItemRichTextEdit do not override
    /// CreateEditor, so each creates a TextEdit, unlike DevExpress, which creates a RadioGroup,
    /// TrackBarControl or RichTextEdit.
    /// </summary>
    public class RepositoryItemRadioGroup : RepositoryItem
    {
        public RadioGroupItemCollection Items { get; } = new RadioGroupItemCollection();
    }

    public class RepositoryItemTrackBar : RepositoryItem
    {
        public int LargeChange { get; set; } = 5;
        public int Maximum { get; set; } = 10;
        public bool ShowValueToolTip { get; set; }
    }

    public class RichTextEditExportOptions
    {
        public DevExpress.XtraRichEdit.Export.PlainTextDocumentExporterOptions PlainText { get; } = new DevExpress.XtraRichEdit.Export.PlainTextDocumentExporterOptions();
    }

    public class RepositoryItemRichTextEdit : RepositoryItem
    {
        public bool AcceptsTab { get; set; }
        public DevExpress.XtraRichEdit.DocumentFormat DocumentFormat { get; set; }
        public int MaxHeight { get; set; }
        public bool ShowCaretInReadOnly { get; set; }
        public DevExpress.XtraRichEdit.RichEditBehaviorOptions OptionsBehavior { get; } = new DevExpress.XtraRichEdit.RichEditBehaviorOptions();
        public RichTextEditExportOptions OptionsExport { get; } = new RichTextEditExportOptions();
    }
}
