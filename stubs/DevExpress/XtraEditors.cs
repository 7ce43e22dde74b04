// Stand-in for DevExpress.XtraEditors: forms, buttons and editors on the Windows Forms base classes. Values are stored,
// events are raised when a value changes or a Perform* method is called; nothing is drawn beyond what Windows Forms draws.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.Utils
{
    public static class EnumDisplayTextHelper
    {
        public static string GetDisplayText(object value)
        {
            var field = value?.GetType().GetField(value.ToString());
            var attr = field == null ? null : (DescriptionAttribute)Attribute.GetCustomAttribute(field, typeof(DescriptionAttribute));
            return attr?.Description ?? value?.ToString() ?? "";
        }
    }
}

namespace DevExpress.XtraEditors
{
    public enum PopupWidthMode { Default, ContentWidth, UseEditorWidth }
    public enum SplitCollapsePanel { None, Panel1, Panel2 }
    public enum SplitFixedPanel { None, Panel1, Panel2 }
    public enum ColumnFilterPopupMode { Default, Classic, Excel }
    public enum NavigatorButtonType { Custom, First, PrevPage, Prev, Next, NextPage, Last, Append, Remove, Edit, EndEdit, CancelEdit }
    public enum NavigatorButtonsTextLocation { None, Begin, Center, End }

    public static class WindowsFormsSettings { public static ColumnFilterPopupMode ColumnFilterPopupMode { get; set; } }

    public class FormIconOptions
    {
        private readonly Form owner;
        public FormIconOptions(Form owner) { this.owner = owner; }
        public Icon Icon { get => owner.Icon; set => owner.Icon = value; }
    }

    public class XtraForm : Form
    {
        public XtraForm() { IconOptions = new FormIconOptions(this); }
        public FormIconOptions IconOptions { get; }
    }

    public class XtraUserControl : UserControl { }

    /// <summary>The text box inside a text editor.</summary>
    public class TextBoxMaskBox : TextBox { }

    public class BaseControl : Control
    {
        public SuperToolTip SuperTip { get; set; }
        public string ToolTip { get; set; } = "";
        public string ToolTipTitle { get; set; } = "";
    }

    public class SimpleButtonImageOptions { public Image Image { get; set; } public ImageList ImageList { get; set; } public int ImageIndex { get; set; } = -1; }
    /// <summary>
    /// Appearance and ImageOptions are only stored. Windows Forms draws the button from its own
    /// Font, colors and Image, whereas DevExpress paints it with these settings.
    /// </summary>
    public class SimpleButton : Button
    {
        public SimpleButtonImageOptions ImageOptions { get; } = new SimpleButtonImageOptions();
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    /// <summary>
    /// Appearance is only stored, and the label is drawn by Windows Forms from its own properties,
    /// unlike DevExpress, which paints with these settings.
    /// </summary>
    public class LabelControl : Label
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();
    }

    public class GroupControlImageOptions { public bool AllowGlyphSkinning { get; set; } public GroupElementLocation Location { get; set; } public Image Image { get; set; } }
    public class GroupControl : GroupBox, ISupportInitialize
    {
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public GroupControlImageOptions CaptionImageOptions { get; } = new GroupControlImageOptions();
        public Locations CaptionLocation { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class SplitGroupPanel : Panel, ISupportInitialize
    {
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public Locations CaptionLocation { get; set; }
        public bool ShowCaption { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>Two panels side by side (or one above the other); Collapsed hides the CollapsePanel.</summary>
    public class SplitContainerControl : Control, ISupportInitialize
    {
        private bool collapsed;
        public SplitContainerControl()
        {
            Panel1 = new SplitGroupPanel { Dock = DockStyle.Left };
            Panel2 = new SplitGroupPanel { Dock = DockStyle.Fill };
            Controls.Add(Panel2);
            Controls.Add(Panel1);
        }
        public SplitGroupPanel Panel1 { get; }
        public SplitGroupPanel Panel2 { get; }
        public AppearanceObject AppearanceCaption { get; } = new AppearanceObject();
        public GroupControlImageOptions CaptionImageOptions { get; } = new GroupControlImageOptions();
        public Locations CaptionLocation { get; set; }
        public bool ShowCaption { get; set; }
        /// <summary>
        /// Horizontal is stored but never read, so Panel1 always stays docked to the left of
        /// Panel2. In DevExpress, false places Panel1 above Panel2.
        /// </summary>
        public bool Horizontal { get; set; } = true;
        public int SplitterPosition { get => Panel1.Width; set => Panel1.Width = value; }
        public SplitCollapsePanel CollapsePanel { get; set; }
        public SplitFixedPanel FixedPanel { get; set; } = SplitFixedPanel.Panel1;
        public bool Collapsed
        {
            get => collapsed;
            set
            {
                collapsed = value;
                if (CollapsePanel == SplitCollapsePanel.Panel1) Panel1.Visible = !value;
                else if (CollapsePanel == SplitCollapsePanel.Panel2) Panel2.Visible = !value;
            }
        }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>Base of the editors: EditValue is the value, Text its string form, Properties the settings.</summary>
    public class BaseEdit : BaseControl
    {
        private RepositoryItem properties;
        private object editValue;
        public RepositoryItem Properties => properties ?? (properties = CreateProperties());
        protected virtual RepositoryItem CreateProperties() => new RepositoryItem();
        public virtual object EditValue
        {
            get => editValue;
            set
            {
                if (Equals(editValue, value)) return;
                editValue = value;
                OnEditValueChanged();
            }
        }
        /// <summary>
        /// Text is Convert.ToString of EditValue, with no display format or mask applied. Setting
        /// Text stores the string itself as EditValue, so a SpinEdit given Text "5" holds the
        /// string "5". DevExpress editors format and parse text through their properties.
        /// </summary>
        public override string Text { get => Convert.ToString(EditValue); set => EditValue = value; }
        public bool EnterMoveNextControl { get; set; }
        public event EventHandler EditValueChanged;
        protected virtual void OnEditValueChanged()
        {
            EditValueChanged?.Invoke(this, EventArgs.Empty);
            properties?.RaiseEditValueChanged(this);
            OnTextChanged(EventArgs.Empty);
        }
    }

    public class TextEdit : BaseEdit
    {
        public new RepositoryItemTextEdit Properties => (RepositoryItemTextEdit)base.Properties;
        protected override RepositoryItem CreateProperties() => new RepositoryItemTextEdit();
        /// <summary>
        /// SelectionStart and SelectionLength are plain stored values here, not tied to any text
        /// box, so setting them selects no text. In DevExpress they select text in the editor.
        /// </summary>
        public int SelectionStart { get; set; }
        public int SelectionLength { get; set; }
    }

    public class MemoEdit : TextEdit
    {
        public new RepositoryItemMemoEdit Properties => (RepositoryItemMemoEdit)base.Properties;
        protected override RepositoryItem CreateProperties() => new RepositoryItemMemoEdit();
    }

    public class ButtonEdit : TextEdit
    {
        public new RepositoryItemButtonEdit Properties => (RepositoryItemButtonEdit)base.Properties;
        protected override RepositoryItem CreateProperties() => new RepositoryItemButtonEdit();
        public event ButtonPressedEventHandler ButtonClick;
        /// <summary>Raises ButtonClick for the button, as a click on it does.</summary>
        public void PerformClick(EditorButton button)
        {
            var e = new ButtonPressedEventArgs(button);
            ButtonClick?.Invoke(this, e);
            Properties.RaiseButtonClick(this, e);
        }
    }

    public class PopupBaseEdit : ButtonEdit { }

    public class ComboBoxEdit : PopupBaseEdit
    {
        public new RepositoryItemComboBox Properties => (RepositoryItemComboBox)base.Properties;
        protected override RepositoryItem CreateProperties() => new RepositoryItemComboBox();
        public int SelectedIndex
        {
            get => Properties.Items.IndexOf(EditValue);
            set => EditValue = value >= 0 && value < Properties.Items.Count ? Properties.Items[value] : null;
        }
        public object SelectedItem { get => EditValue; set => EditValue = value; }
        public event EventHandler SelectedIndexChanged;
        /// <summary>
        /// SelectedIndexChanged is raised on every EditValue change, even when the index stays the
        /// same. For example, changing EditValue from "x" to "y", neither in Items, keeps
        /// SelectedIndex at -1 yet raises the event. DevExpress raises it only when the selected
        /// index changes.
        /// </summary>
        protected override void OnEditValueChanged()
        {
            base.OnEditValueChanged();
            SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
        }
    }

    public class ImageComboBoxEdit : ComboBoxEdit
    {
        public new RepositoryItemImageComboBox Properties => (RepositoryItemImageComboBox)base.Properties;
        protected override RepositoryItem CreateProperties() => new RepositoryItemImageComboBox();
    }

    public class BaseSpinEdit : ButtonEdit { }
    public class SpinEdit : BaseSpinEdit
    {
        public new RepositoryItemSpinEdit Properties => (RepositoryItemSpinEdit)base.Properties;
        protected override RepositoryItem CreateProperties() => new RepositoryItemSpinEdit();
        public decimal Value { get => EditValue == null ? 0m : Convert.ToDecimal(EditValue); set => EditValue = value; }
    }

    public class PopupBaseAutoSearchEdit : PopupBaseEdit
    {
        public new RepositoryItemPopupBaseAutoSearchEdit Properties => (RepositoryItemPopupBaseAutoSearchEdit)base.Properties;
        protected override RepositoryItem CreateProperties() => new RepositoryItemPopupBaseAutoSearchEdit();
    }

    public class LookUpEditBase : PopupBaseAutoSearchEdit
    {
        public new RepositoryItemLookUpEditBase Properties => (RepositoryItemLookUpEditBase)base.Properties;
        protected override RepositoryItem CreateProperties() => new RepositoryItemLookUpEditBase();
    }

    public class LookUpEdit : LookUpEditBase
    {
        public new RepositoryItemLookUpEdit Properties => (RepositoryItemLookUpEdit)base.Properties;
        protected override RepositoryItem CreateProperties() => new RepositoryItemLookUpEdit();
    }

    public class GridLookUpEditBase : LookUpEditBase
    {
        public new RepositoryItemGridLookUpEdit Properties => (RepositoryItemGridLookUpEdit)base.Properties;
        protected override RepositoryItem CreateProperties() => new RepositoryItemGridLookUpEdit();
    }

    public class SearchLookUpEdit : GridLookUpEditBase
    {
        public new RepositoryItemSearchLookUpEdit Properties => (RepositoryItemSearchLookUpEdit)base.Properties;
        protected override RepositoryItem CreateProperties() => new RepositoryItemSearchLookUpEdit();
    }

    public class CheckEdit : BaseEdit
    {
        public new RepositoryItemCheckEdit Properties => (RepositoryItemCheckEdit)base.Properties;
        protected override RepositoryItem CreateProperties() => new RepositoryItemCheckEdit();
        /// <summary>
        /// Only a boolean true counts as checked, so an EditValue of 1 or "Y" reads as unchecked.
        /// DevExpress compares EditValue with the ValueChecked value in its properties.
        /// </summary>
        public bool Checked { get => EditValue is bool b && b; set => EditValue = value; }
    }

    public class ToggleSwitch : BaseEdit
    {
        public new RepositoryItemToggleSwitch Properties => (RepositoryItemToggleSwitch)base.Properties;
        protected override RepositoryItem CreateProperties() => new RepositoryItemToggleSwitch();
        /// <summary>
        /// As with CheckEdit, only a boolean true reads as on. DevExpress compares EditValue with
        /// the ValueOn value in its properties.
        /// </summary>
        public bool IsOn { get => EditValue is bool b && b; set => EditValue = value; }
    }

    public class RadioGroup : BaseEdit
    {
        public new RepositoryItemRadioGroup Properties => (RepositoryItemRadioGroup)base.Properties;
        protected override RepositoryItem CreateProperties() => new RepositoryItemRadioGroup();
        public int SelectedIndex
        {
            get { for (int i = 0; i < Properties.Items.Count; i++) if (Equals(Properties.Items[i].Value, EditValue)) return i; return -1; }
            set => EditValue = value >= 0 && value < Properties.Items.Count ? Properties.Items[value].Value : null;
        }
    }

    public class CheckedListBoxControl : CheckedListBox, ISupportInitialize
    {
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public string ToolTip { get; set; } = "";
        public void BeginInit() { }
        public void EndInit() { }
    }

    public static class XtraMessageBox
    {
        /// <summary>
        /// Each overload passes its arguments straight to the Windows Forms MessageBox, so the
        /// standard system dialog appears instead of the skinned DevExpress box.
        /// </summary>
        public static DialogResult Show(string text) => MessageBox.Show(text);
        public static DialogResult Show(string text, string caption) => MessageBox.Show(text, caption);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons) => MessageBox.Show(text, caption, buttons);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => MessageBox.Show(text, caption, buttons, icon);
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton) => MessageBox.Show(text, caption, buttons, icon, defaultButton);
        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => MessageBox.Show(owner, text, caption, buttons, icon);
    }

    public class XtraInputBoxArgs
    {
        public string Caption { get; set; } = "";
        public string Prompt { get; set; } = "";
        public object DefaultResponse { get; set; }
        public BaseEdit Editor { get; set; }
        public IWin32Window Owner { get; set; }
        public DialogResult[] Buttons { get; set; } = { DialogResult.OK, DialogResult.Cancel };
    }

    /// <summary>Asks for one value in a small dialog with the given editor (a TextEdit when none).</summary>
    public static class XtraInputBox
    {
        public static object Show(XtraInputBoxArgs args)
        {
            // args.Buttons is never read, and the dialog has only an OK button. The result is null
            // only when the dialog closes another way, such as by its close box. DevExpress shows
            // a button for each entry in Buttons.
            using (var f = new XtraForm { Text = args.Caption, Width = 360, Height = 150, StartPosition = FormStartPosition.CenterParent })
            {
                var editor = args.Editor ?? new TextEdit();
                editor.EditValue = args.DefaultResponse;
                var label = new Label { Text = args.Prompt, Dock = DockStyle.Top };
                editor.Dock = DockStyle.Top;
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
                f.Controls.Add(editor); f.Controls.Add(label); f.Controls.Add(ok);
                f.AcceptButton = ok;
                return f.ShowDialog(args.Owner) == DialogResult.OK ? editor.EditValue : null;
            }
        }
        public static string Show(string prompt, string title, string defaultResponse) => Convert.ToString(Show(new XtraInputBoxArgs { Prompt = prompt, Caption = title, DefaultResponse = defaultResponse }));
    }

    public class XtraSaveFileDialog : Component
    {
        private readonly SaveFileDialog dialog = new SaveFileDialog();
        public XtraSaveFileDialog(IContainer container) { container?.Add(this); }
        public string FileName { get => dialog.FileName; set => dialog.FileName = value; }
        public string DefaultExt { get => dialog.DefaultExt; set => dialog.DefaultExt = value; }
        public string Filter { get => dialog.Filter; set => dialog.Filter = value; }
        public string Title { get => dialog.Title; set => dialog.Title = value; }
        public DialogResult ShowDialog() => dialog.ShowDialog();
    }

    public class XtraOpenFileDialog : Component
    {
        private readonly OpenFileDialog dialog = new OpenFileDialog();
        public XtraOpenFileDialog(IContainer container) { container?.Add(this); }
        public string FileName { get => dialog.FileName; set => dialog.FileName = value; }
        public string DefaultExt { get => dialog.DefaultExt; set => dialog.DefaultExt = value; }
        public string Filter { get => dialog.Filter; set => dialog.Filter = value; }
        public string Title { get => dialog.Title; set => dialog.Title = value; }
        public DialogResult ShowDialog() => dialog.ShowDialog();
    }

    // Navigator (the button bar under a grid).
    public class NavigatorButtonBase
    {
        public NavigatorButtonType ButtonType { get; protected set; }
        public object Tag { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public string Hint { get; set; } = "";
        public int ImageIndex { get; set; } = -1;
    }
    public class NavigatorButton : NavigatorButtonBase
    {
        public NavigatorButton(NavigatorButtonType type) { ButtonType = type; }
    }
    public class NavigatorCustomButton : NavigatorButtonBase
    {
        public NavigatorCustomButton() { ButtonType = NavigatorButtonType.Custom; }
        public NavigatorCustomButton(int index, int imageIndex, bool enabled, bool visible, string hint, object tag) : this()
        {
            ImageIndex = imageIndex; Enabled = enabled; Visible = visible; Hint = hint; Tag = tag;
        }
    }
    public class NavigatorCustomButtons : List<NavigatorCustomButton> { }

    public class ControlNavigatorButtons
    {
        public NavigatorButton First { get; } = new NavigatorButton(NavigatorButtonType.First);
        public NavigatorButton PrevPage { get; } = new NavigatorButton(NavigatorButtonType.PrevPage);
        public NavigatorButton Prev { get; } = new NavigatorButton(NavigatorButtonType.Prev);
        public NavigatorButton Next { get; } = new NavigatorButton(NavigatorButtonType.Next);
        public NavigatorButton NextPage { get; } = new NavigatorButton(NavigatorButtonType.NextPage);
        public NavigatorButton Last { get; } = new NavigatorButton(NavigatorButtonType.Last);
        public NavigatorButton Append { get; } = new NavigatorButton(NavigatorButtonType.Append);
        public NavigatorButton Remove { get; } = new NavigatorButton(NavigatorButtonType.Remove);
        public NavigatorButton Edit { get; } = new NavigatorButton(NavigatorButtonType.Edit);
        public NavigatorButton EndEdit { get; } = new NavigatorButton(NavigatorButtonType.EndEdit);
        public NavigatorButton CancelEdit { get; } = new NavigatorButton(NavigatorButtonType.CancelEdit);
        public NavigatorCustomButtons CustomButtons { get; } = new NavigatorCustomButtons();
        public object ImageList { get; set; }
    }

    public class NavigatorButtonClickEventArgs : EventArgs
    {
        public NavigatorButtonClickEventArgs(NavigatorButtonBase button) { Button = button; }
        public NavigatorButtonBase Button { get; }
        public bool Handled { get; set; }
    }
    public delegate void NavigatorButtonClickEventHandler(object sender, NavigatorButtonClickEventArgs e);

    public class NavigatorBase
    {
        public ControlNavigatorButtons Buttons { get; } = new ControlNavigatorButtons();
        public NavigatorCustomButtons CustomButtons => Buttons.CustomButtons;
        public NavigatorButtonsTextLocation TextLocation { get; set; }
        public string TextStringFormat { get; set; } = "";
        public event NavigatorButtonClickEventHandler ButtonClick;
        /// <summary>Raises ButtonClick, as a click on the button does.</summary>
        public bool PerformClick(NavigatorButtonBase button)
        {
            var e = new NavigatorButtonClickEventArgs(button);
            ButtonClick?.Invoke(this, e);
            return e.Handled;
        }
    }

    public class ControlNavigator : Control
    {
        private readonly NavigatorBase navigator = new NavigatorBase();
        public ControlNavigatorButtons Buttons => navigator.Buttons;
    }
}

namespace DevExpress.XtraEditors.Mask
{
    public enum MaskType { None, DateTime, DateTimeAdvancingCaret, Numeric, RegEx, Regular, Simple, Custom }
    public class MaskProperties
    {
        public MaskType MaskType { get; set; }
        public string EditMask { get; set; } = "";
        public bool UseMaskAsDisplayFormat { get; set; }
    }
}

namespace DevExpress.XtraEditors.Controls
{
    public enum ButtonPredefines { Ellipsis, Glyph, Combo, Close, Delete, OK, Plus, Minus, Search, Clear }
    public enum BestFitMode { None, BestFit, BestFitResizePopup }
    public enum TextEditStyles { Standard, DisableTextEditor, HideTextEditor }
    public enum BorderStyles { Default, NoBorder, Simple, Flat, HotFlat, UltraFlat, Style3D, Office2003 }
    public enum FilterButtonShowMode { Default, Button, SmartTag }

    public class EditorButtonImageOptions
    {
        public Image Image { get; set; }
        public bool EnableTransparency { get; set; }
    }

    public class EditorButton
    {
        public EditorButton() : this(ButtonPredefines.Ellipsis) { }
        public EditorButton(ButtonPredefines kind) { Kind = kind; }
        /// <summary>
        /// The four appearance objects and toolTipAnchor passed here are dropped. DevExpress keeps
        /// them on the button.
        /// </summary>
        public EditorButton(ButtonPredefines kind, string caption, int width, bool enabled, bool visible, bool isLeft, EditorButtonImageOptions imageOptions,
            KeyShortcut shortcut, SerializableAppearanceObject appearance, SerializableAppearanceObject appearanceHovered, SerializableAppearanceObject appearancePressed,
            SerializableAppearanceObject appearanceDisabled, string toolTip, object tag, SuperToolTip superTip, ToolTipAnchor toolTipAnchor)
        {
            Kind = kind; Caption = caption; Width = width; Enabled = enabled; Visible = visible; IsLeft = isLeft;
            ImageOptions = imageOptions ?? new EditorButtonImageOptions(); Shortcut = shortcut; ToolTip = toolTip; Tag = tag; SuperTip = superTip;
        }
        public ButtonPredefines Kind { get; set; }
        public string Caption { get; set; } = "";
        public int Width { get; set; } = -1;
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool IsLeft { get; set; }
        public EditorButtonImageOptions ImageOptions { get; set; } = new EditorButtonImageOptions();
        public KeyShortcut Shortcut { get; set; }
        public string ToolTip { get; set; } = "";
        public object Tag { get; set; }
        public SuperToolTip SuperTip { get; set; }
    }

    public class EditorButtonCollection : CollectionBase, IEnumerable<EditorButton>
    {
        public EditorButton this[int index] => (EditorButton)List[index];
        public void Add(EditorButton button) => List.Add(button);
        public void AddRange(EditorButton[] buttons) { foreach (var b in buttons) List.Add(b); }
        public new IEnumerator<EditorButton> GetEnumerator() { foreach (EditorButton b in List) yield return b; }
    }

    public class ButtonPressedEventArgs : EventArgs
    {
        public ButtonPressedEventArgs(EditorButton button) { Button = button; }
        public EditorButton Button { get; }
    }
    public delegate void ButtonPressedEventHandler(object sender, ButtonPressedEventArgs e);

    public class BaseContainerValidateEditorEventArgs : CancelEventArgs
    {
        public BaseContainerValidateEditorEventArgs(object value) { Value = value; }
        public object Value { get; set; }
        public bool Valid { get; set; } = true;
        public string ErrorText { get; set; } = "";
    }
    public delegate void BaseContainerValidateEditorEventHandler(object sender, BaseContainerValidateEditorEventArgs e);

    public class OpenLinkEventArgs : EventArgs
    {
        public OpenLinkEventArgs(object editValue) { EditValue = editValue; }
        public object EditValue { get; set; }
        public bool Handled { get; set; }
    }
    public delegate void OpenLinkEventHandler(object sender, OpenLinkEventArgs e);

    public class ComboBoxItemCollection : List<object>
    {
        public void AddRange(IEnumerable items) { foreach (var i in items) Add(i); }
    }

    public class ImageComboBoxItem
    {
        public ImageComboBoxItem() { }
        public ImageComboBoxItem(string description, object value, int imageIndex) { Description = description; Value = value; ImageIndex = imageIndex; }
        public string Description { get; set; }
        public object Value { get; set; }
        public int ImageIndex { get; set; } = -1;
        public override string ToString() => Description;
    }
    public class ImageComboBoxItemCollection : List<ImageComboBoxItem> { }

    public class LookUpColumnInfo
    {
        public LookUpColumnInfo() { }
        public LookUpColumnInfo(string fieldName, string caption) { FieldName = fieldName; Caption = caption; }
        public string FieldName { get; set; } = "";
        public string Caption { get; set; } = "";
    }
    public class LookUpColumnInfoCollection : List<LookUpColumnInfo> { }

    public class RadioGroupItem
    {
        public RadioGroupItem() { }
        public RadioGroupItem(object value, string description) { Value = value; Description = description; }
        public object Value { get; set; }
        public string Description { get; set; } = "";
    }
    public class RadioGroupItemCollection : List<RadioGroupItem> { }
}
