// Stand-in for DevExpress (Utils, LookAndFeel, Skins, Export): plain types that store what the add-on sets, no rendering.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }
    public enum FormatType { None, Numeric, DateTime, Custom }
    public enum ToolTipAnchor { Default, Object, Cursor }
    public enum VertAlignment { Default, Top, Center, Bottom }
    public enum HorzAlignment { Default, Near, Center, Far }
    public enum WordWrap { Default, Wrap, NoWrap }
    public enum Locations { Default, Left, Top, Right, Bottom }
    public enum GroupElementLocation { Default, BeforeText, AfterText }

    public class AppearanceOptions
    {
        public bool UseFont { get; set; }
        public bool UseBackColor { get; set; }
        public bool UseForeColor { get; set; }
        public bool UseTextOptions { get; set; }
    }

    public class TextOptions
    {
        public VertAlignment VAlignment { get; set; }
        public HorzAlignment HAlignment { get; set; }
        public WordWrap WordWrap { get; set; }
    }

    /// <summary>
    /// Setting Font, BackColor or ForeColor here leaves the matching Options.Use flag as it was.
    /// DevExpress turns that flag on when the value is set, so code that reads Options after
    /// assigning a color sees false in this stub.
    /// </summary>
    public class AppearanceObject
    {
        public AppearanceOptions Options { get; } = new AppearanceOptions();
        public TextOptions TextOptions { get; } = new TextOptions();
        public Font Font { get; set; } = Control.DefaultFont;
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public Color ForeColor { get; set; }
        public int FontSizeDelta { get; set; }
    }

    public class SerializableAppearanceObject : AppearanceObject { }
    public class AppearanceObjectEx : AppearanceObject { }

    public class BaseToolTipItem { }
    public class ToolTipItem : BaseToolTipItem
    {
        public string Text { get; set; }
        public int LeftIndent { get; set; }
    }
    public class ToolTipTitleItem : BaseToolTipItem { public string Text { get; set; } }
    public class ToolTipItemCollection : List<BaseToolTipItem> { }
    public class SuperToolTip
    {
        public ToolTipItemCollection Items { get; } = new ToolTipItemCollection();
        public bool AllowHtmlText { get; set; }
    }

    public class FormatInfo
    {
        public FormatType FormatType { get; set; }
        public string FormatString { get; set; } = "";
    }

    public class KeyShortcut
    {
        public KeyShortcut(Keys key) { Key = key; }
        public Keys Key { get; }
    }

    public class DxImageUri { public string Uri { get; set; } }

    public class SvgImageCollection : Component, ISupportInitialize
    {
        public SvgImageCollection(IContainer container) { container?.Add(this); }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class OptionsLayoutBase
    {
        public static OptionsLayoutBase FullLayout { get; } = new OptionsLayoutBase();
        public string LayoutVersion { get; set; } = "";
    }

    public class OptionsColumnLayout
    {
        public bool AddNewColumns { get; set; } = true;
        public bool RemoveOldColumns { get; set; } = true;
        public bool StoreAllOptions { get; set; }
        public bool StoreAppearance { get; set; }
        public bool StoreLayout { get; set; } = true;
    }

    public class OptionsLayoutGrid : OptionsLayoutBase
    {
        public OptionsColumnLayout Columns { get; } = new OptionsColumnLayout();
        public bool StoreAllOptions { get; set; }
        public bool StoreAppearance { get; set; }
        public bool StoreDataSettings { get; set; } = true;
        public bool StoreVisualOptions { get; set; } = true;
    }
}

namespace DevExpress.Utils.Menu
{
    public class DXMenuItem
    {
        public DXMenuItem() { }
        public DXMenuItem(string caption) { Caption = caption; }
        public DXMenuItem(string caption, EventHandler click, Image image) { Caption = caption; Click += click; Image = image; }
        public string Caption { get; set; }
        public Image Image { get; set; }
        public bool BeginGroup { get; set; }
        public object Tag { get; set; }
        public event EventHandler Click;
        public void PerformClick() => Click?.Invoke(this, EventArgs.Empty);
    }
    public class DXMenuCheckItem : DXMenuItem
    {
        public DXMenuCheckItem(string caption, bool check, Image image, EventHandler click) : base(caption, click, image) { Checked = check; }
        public bool Checked { get; set; }
    }
    public class DXMenuItemCollection : List<DXMenuItem> { }
    public class DXPopupMenu : DXMenuItem { public DXMenuItemCollection Items { get; } = new DXMenuItemCollection(); }
}

namespace DevExpress.Utils.Drawing
{
    public enum GlyphTextCaseMode { Default, UpperCase, LowerCase }
    public enum GlyphTextSymbolCount { One, Two }
    public class StubGlyphOptions { }
}

namespace DevExpress.Utils.Behaviors
{
    public abstract class Behavior { }

    /// <summary>Keeps the behaviors attached to each control.</summary>
    public class BehaviorManager : Component, ISupportInitialize
    {
        private readonly Dictionary<object, List<Behavior>> behaviors = new Dictionary<object, List<Behavior>>();
        public BehaviorManager(IContainer container) { container?.Add(this); }
        public void SetBehaviors(object target, Behavior[] items)
        {
            if (!behaviors.TryGetValue(target, out var list)) behaviors[target] = list = new List<Behavior>();
            list.AddRange(items);
        }
        public T GetBehavior<T>(object target) where T : Behavior
        {
            if (behaviors.TryGetValue(target, out var list)) foreach (var b in list) if (b is T t) return t;
            return null;
        }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.Utils.Behaviors.Common
{
    public enum Storage { Registry, File, EntryPoint }

    public class PersistenceBehaviorProperties
    {
        public string Path { get; set; } = "";
        public Storage Storage { get; set; }
        public bool StoreChildLayouts { get; set; }
    }

    public class PersistenceBehavior : Behavior
    {
        public PersistenceBehaviorProperties Properties { get; } = new PersistenceBehaviorProperties();
        public static PersistenceBehavior Create(Type source, string path, Storage storage, DefaultBoolean storeChildLayouts)
        {
            var b = new PersistenceBehavior();
            b.Properties.Path = path;
            b.Properties.Storage = storage;
            b.Properties.StoreChildLayouts = storeChildLayouts == DefaultBoolean.True;
            return b;
        }
    }

    public class StubGlyphBehavior : Behavior
    {
        public static StubGlyphBehavior Create(Type source, DevExpress.Utils.Drawing.StubGlyphOptions options, System.Drawing.Size size) => new StubGlyphBehavior();
    }
}

namespace DevExpress.Utils.BehaviorSource
{
    public class PersistenceBehaviorSourceForForm { }
}

namespace DevExpress.LookAndFeel
{
    public class UserLookAndFeel
    {
        public static UserLookAndFeel Default { get; } = new UserLookAndFeel();
        /// <summary>
        /// Setting SkinName only stores the string in this stub. DevExpress applies the named skin
        /// to the controls that use this look and feel.
        /// </summary>
        public string SkinName { get; set; } = "";
        public UserLookAndFeel ActiveLookAndFeel => this;
    }
    public class DefaultLookAndFeel : Component
    {
        public DefaultLookAndFeel(IContainer container) { container?.Add(this); }
        public UserLookAndFeel LookAndFeel => UserLookAndFeel.Default;
    }
}

namespace DevExpress.Skins
{
    public class SkinElement { public DevExpress.Utils.AppearanceObject Color { get; } = new DevExpress.Utils.AppearanceObject(); }
    public class Skin
    {
        private readonly Dictionary<string, SkinElement> elements = new Dictionary<string, SkinElement>();
        public SkinElement this[string name] => elements.TryGetValue(name, out var e) ? e : elements[name] = new SkinElement();
    }
    public static class GridSkins
    {
        private static readonly Skin skin = new Skin();
        /// <summary>
        /// The lookAndFeel argument is ignored, and every call gets one shared skin. DevExpress
        /// returns the skin of the look and feel it is given.
        /// </summary>
        public static Skin GetSkin(object lookAndFeel) => skin;
    }
}

namespace DevExpress.UserSkins
{
    /// <summary>
    /// Register does nothing in this stub. DevExpress registers its bonus skins here so their names
    /// can be used as SkinName.
    /// </summary>
    public static class BonusSkins { public static void Register() { } }
}

namespace DevExpress.Export
{
    public enum ExportType { Default, DataAware, WYSIWYG }
    public static class ExportSettings { public static ExportType DefaultExportType { get; set; } }
}

namespace DevExpress.Drawing.Printing
{
    public enum DXPaperKind { Custom = 0, Letter = 1, A4 = 9 }
}
