// Stand-in for DevExpress.XtraBars, XtraNavBar and XtraTab: menus, toolbars, navigation bars and tab pages.
// Bar items keep their caption, image and visibility and raise ItemClick from PerformClick; nothing is drawn.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraBars
{
    public enum BarItemVisibility { Always, Never, OnlyInCustomizing, OnlyInRuntime }
    public enum BarItemLinkAlignment { Default, Left, Right }
    [Flags] public enum BarLinkUserDefines { None = 0, Caption = 1, PaintStyle = 2, Width = 4, KeyTip = 8 }
    public enum BarDockStyle { None, Left, Top, Right, Bottom, Standalone }
    public enum BarItemPaintStyle { Standard, Caption, CaptionInMenu, CaptionGlyph }

    public class BarShortcut
    {
        public BarShortcut(Keys key) { Key = key; }
        public Keys Key { get; }
    }

    public class BarItemImageOptions
    {
        public int ImageIndex { get; set; } = -1;
        public DxImageUri ImageUri { get; } = new DxImageUri();
        public Size SvgImageSize { get; set; }
        public Image Image { get; set; }
        public Image LargeImage { get; set; }
    }

    public class ItemClickEventArgs : EventArgs
    {
        public ItemClickEventArgs(BarItem item, BarItemLink link) { Item = item; Link = link; }
        public BarItem Item { get; }
        public BarItemLink Link { get; }
    }
    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    public class BarItemLink
    {
        public BarItemLink(BarItem item) { Item = item; }
        public BarItem Item { get; }
    }
    public class BarSubItemLink : BarItemLink { public BarSubItemLink(BarItem item) : base(item) { } }
    public class BarItemLinkCollection : List<BarItemLink> { }

    public class LinkPersistInfo
    {
        public LinkPersistInfo(BarItem item) { Item = item; }
        public LinkPersistInfo(BarItem item, bool beginGroup) { Item = item; BeginGroup = beginGroup; }
        /// <summary>
        /// The caption, user-defines, edit-width flag and key tip passed here are not kept.
        /// DevExpress stores them on the link info.
        /// </summary>
        public LinkPersistInfo(BarLinkUserDefines userDefine, BarItem item, string caption, bool beginGroup, bool visible, bool editWidthDefined, int width, object keyTip, BarItemPaintStyle paintStyle)
        { Item = item; BeginGroup = beginGroup; Visible = visible; Width = width; PaintStyle = paintStyle; }
        public BarItem Item { get; }
        public bool BeginGroup { get; }
        public bool Visible { get; } = true;
        public int Width { get; }
        public BarItemPaintStyle PaintStyle { get; }
    }
    public class LinksInfo : List<LinkPersistInfo> { }

    public class BarItem : Component
    {
        public string Caption { get; set; } = "";
        public int Id { get; set; }
        public string Name { get; set; } = "";
        public bool Enabled { get; set; } = true;
        public BarItemVisibility Visibility { get; set; }
        public SuperToolTip SuperTip { get; set; }
        public BarItemImageOptions ImageOptions { get; } = new BarItemImageOptions();
        public int ImageIndex { get => ImageOptions.ImageIndex; set => ImageOptions.ImageIndex = value; }
        public BarShortcut ItemShortcut { get; set; }
        public BarItemLinkAlignment Alignment { get; set; }
        public BarItemPaintStyle PaintStyle { get; set; }
        public BorderStyles Border { get; set; }
        public object Tag { get; set; }
        public BarManager Manager { get; set; }
        public event ItemClickEventHandler ItemClick;
        /// <summary>Raises ItemClick, as a click on the item does (only when it is enabled).</summary>
        public void PerformClick()
        {
            if (!Enabled) return;
            var e = new ItemClickEventArgs(this, new BarItemLink(this));
            ItemClick?.Invoke(this, e);
            Manager?.RaiseItemClick(e);
        }
    }

    public class BarButtonItem : BarItem
    {
        public BarButtonItem() { }
        public BarButtonItem(BarManager manager, string caption) { Manager = manager; Caption = caption; }
        public bool DropDownEnabled { get; set; } = true;
        public PopupMenu DropDownControl { get; set; }
    }
    public class BarCheckItem : BarItem { public bool Checked { get; set; } }
    public class BarStaticItem : BarItem { }
    public class BarSubItem : BarItem
    {
        /// <summary>
        /// As on Bar, LinksPersistInfo and ItemLinks are separate lists here, and nothing fills
        /// ItemLinks from the persist info as DevExpress does.
        /// </summary>
        public LinksInfo LinksPersistInfo { get; } = new LinksInfo();
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
    }

    public class BarEditItem : BarItem
    {
        private object editValue;
        public RepositoryItem Edit { get; set; }
        public int EditWidth { get; set; }
        public object EditValue
        {
            get => editValue;
            set { if (Equals(editValue, value)) return; editValue = value; EditValueChanged?.Invoke(this, EventArgs.Empty); }
        }
        public event EventHandler EditValueChanged;
    }

    public class BarItems : List<BarItem> { }

    public class BarOptions
    {
        public bool AllowQuickCustomization { get; set; } = true;
        public bool DrawDragBorder { get; set; } = true;
        public bool UseWholeRow { get; set; }
        public bool DisableClose { get; set; }
        public bool DisableCustomization { get; set; }
        public bool MultiLine { get; set; }
    }

    public class Bar
    {
        public Bar() { }
        public Bar(BarManager manager, string name) { Manager = manager; BarName = name; }
        public BarManager Manager { get; set; }
        public string BarName { get; set; } = "";
        public string Text { get; set; } = "";
        public int DockCol { get; set; }
        public int DockRow { get; set; }
        public BarDockStyle DockStyle { get; set; }
        public BarOptions OptionsBar { get; } = new BarOptions();
        /// <summary>
        /// Nothing copies LinksPersistInfo into ItemLinks in this stub, so items given through
        /// LinksPersistInfo never show up in ItemLinks. DevExpress builds the item links from the
        /// persist info when the manager initializes.
        /// </summary>
        public LinksInfo LinksPersistInfo { get; } = new LinksInfo();
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
    }
    public class Bars : List<Bar> { }

    public class BarDockControl : Control
    {
        public BarManager Manager { get; set; }
        public bool CausesValidation2 { get; set; }
    }
    public class BarDockControls : List<BarDockControl> { }

    /// <summary>Keeps the bars and items of a form.</summary>
    public class BarManager : Component, ISupportInitialize
    {
        public BarManager() { }
        public BarManager(IContainer container) { container?.Add(this); }
        public Bars Bars { get; } = new Bars();
        public BarDockControls DockControls { get; } = new BarDockControls();
        private readonly BarItems items = new BarItems();
        public BarItems Items => items;
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        public Control Form { get; set; }
        public object Images { get; set; }
        public Bar MainMenu { get; set; }
        public Bar StatusBar { get; set; }
        public int MaxItemId { get; set; }
        public bool AllowCustomization { get; set; } = true;
        public bool AllowQuickCustomization { get; set; } = true;
        public bool AllowMoveBarOnToolbar { get; set; } = true;
        public bool UseAltKeyForMenu { get; set; } = true;
        /// <summary>
        /// Items added to Items get this manager as their Manager only here (EndInit also calls
        /// this). Until then, PerformClick on them does not raise the manager's ItemClick.
        /// DevExpress links an item to its manager as soon as it is added.
        /// </summary>
        public void ForceInitialize() { foreach (var i in Items) i.Manager = this; }
        public event ItemClickEventHandler ItemClick;
        internal void RaiseItemClick(ItemClickEventArgs e) => ItemClick?.Invoke(this, e);
        public void BeginInit() { }
        public void EndInit() => ForceInitialize();
    }

    public class PopupMenu : Component
    {
        public PopupMenu() { }
        public PopupMenu(IContainer container) { container?.Add(this); }
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
        public BarManager Manager { get; set; }
        /// <summary>
        /// ShowPopup does nothing and ignores the point. DevExpress shows the menu at that screen
        /// point.
        /// </summary>
        public void ShowPopup(Point p) { }
    }
}

namespace DevExpress.XtraBars.Docking
{
    public class DockManager : Component { public object MenuManager { get; set; } }
}

namespace DevExpress.XtraBars.Navigation
{
    public class AccordionControlElementCollection : List<AccordionControlElement> { }
    public class AccordionControlElement
    {
        public string Text { get; set; } = "";
        public AccordionControlElementCollection Elements { get; } = new AccordionControlElementCollection();
    }
    public class AccordionControl : Control { public AccordionControlElementCollection Elements { get; } = new AccordionControlElementCollection(); }
}

namespace DevExpress.XtraBars.Ribbon
{
    public class RibbonBarItems : List<DevExpress.XtraBars.BarItem> { }
    public class RibbonPageGroup { public string Text { get; set; } = ""; public DevExpress.XtraBars.BarItemLinkCollection ItemLinks { get; } = new DevExpress.XtraBars.BarItemLinkCollection(); }
    public class RibbonPageGroupCollection : List<RibbonPageGroup> { }
    public class RibbonPage { public string Text { get; set; } = ""; public RibbonPageGroupCollection Groups { get; } = new RibbonPageGroupCollection(); }
    public class RibbonPageCollection : List<RibbonPage> { }
    public class RibbonControl : Control
    {
        public RibbonBarItems Items { get; } = new RibbonBarItems();
        public RibbonPageCollection Pages { get; } = new RibbonPageCollection();
    }
}

namespace DevExpress.XtraNavBar
{
    public class NavElementImageOptions { public Image SmallImage { get; set; } public Image LargeImage { get; set; } }

    public class NavBarItem : Component
    {
        public NavBarItem() { }
        public NavBarItem(string caption) { Caption = caption; }
        public string Caption { get; set; } = "";
        public string Name { get; set; } = "";
        public object Tag { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public SuperToolTip SuperTip { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public AppearanceObject AppearanceHotTracked { get; } = new AppearanceObject();
        public AppearanceObject AppearancePressed { get; } = new AppearanceObject();
        public NavElementImageOptions ImageOptions { get; } = new NavElementImageOptions();
        public event NavBarLinkEventHandler LinkClicked;
        /// <summary>Raises LinkClicked, as a click on one of the item's links does.</summary>
        public void PerformClick() => LinkClicked?.Invoke(this, new NavBarLinkEventArgs(new NavBarItemLink(this)));
    }

    public class NavBarItemLink
    {
        public NavBarItemLink() { }
        public NavBarItemLink(NavBarItem item) { Item = item; }
        public NavBarItem Item { get; set; }
        public NavBarGroup Group { get; internal set; }
    }

    public class NavBarLinkEventArgs : EventArgs
    {
        public NavBarLinkEventArgs(NavBarItemLink link) { Link = link; }
        public NavBarItemLink Link { get; }
    }
    public delegate void NavBarLinkEventHandler(object sender, NavBarLinkEventArgs e);

    public class NavLinkCollection : List<NavBarItemLink>
    {
        private readonly NavBarGroup group;
        public NavLinkCollection(NavBarGroup group) { this.group = group; }
        public new void Add(NavBarItemLink link) { link.Group = group; base.Add(link); }
        public new void AddRange(IEnumerable<NavBarItemLink> links) { foreach (var l in links) Add(l); }
    }

    public class NavBarGroup : Component
    {
        public NavBarGroup() { ItemLinks = new NavLinkCollection(this); }
        public NavBarGroup(string caption) : this() { Caption = caption; }
        public string Caption { get; set; } = "";
        public string Name { get; set; } = "";
        public bool Expanded { get; set; }
        public AppearanceObject Appearance { get; } = new AppearanceObject();
        public NavElementImageOptions ImageOptions { get; } = new NavElementImageOptions();
        public NavLinkCollection ItemLinks { get; }
        public NavBarControl NavBar { get; internal set; }
        /// <summary>Adds a new item with a link to it in this group.</summary>
        public NavBarItemLink AddItem()
        {
            var item = new NavBarItem();
            NavBar?.Items.Add(item);
            var link = new NavBarItemLink(item);
            ItemLinks.Add(link);
            return link;
        }
    }

    public class NavGroupCollection : List<NavBarGroup>
    {
        private readonly NavBarControl owner;
        public NavGroupCollection(NavBarControl owner) { this.owner = owner; }
        public new void Add(NavBarGroup g) { g.NavBar = owner; base.Add(g); }
        public new void AddRange(IEnumerable<NavBarGroup> groups) { foreach (var g in groups) Add(g); }
    }
    public class NavItemCollection : List<NavBarItem> { }

    public class OptionsNavPane { public int ExpandedWidth { get; set; } }

    public class NavBarHitInfo
    {
        public NavBarGroup Group { get; set; }
        public NavBarItemLink Link { get; set; }
        public bool InLink => Link != null;
    }

    public class NavBarControl : Control, ISupportInitialize
    {
        public NavBarControl() { Groups = new NavGroupCollection(this); }
        public NavGroupCollection Groups { get; }
        public NavItemCollection Items { get; } = new NavItemCollection();
        public NavBarGroup ActiveGroup { get; set; }
        public OptionsNavPane OptionsNavPane { get; } = new OptionsNavPane();
        /// <summary>
        /// The point is ignored and the hit info is always empty, so InLink is false and Group is
        /// null. DevExpress reports the group and link under the point.
        /// </summary>
        public NavBarHitInfo CalcHitInfo(Point pt) => new NavBarHitInfo();
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace DevExpress.XtraTab
{
    public class XtraTabPage : Panel { }

    public class XtraTabPageCollection : List<XtraTabPage>
    {
        private readonly XtraTabControl owner;
        public XtraTabPageCollection(XtraTabControl owner) { this.owner = owner; }
        public XtraTabPage Add() { var p = new XtraTabPage(); Add(p); return p; }
        public new void Add(XtraTabPage page) { base.Add(page); page.Dock = DockStyle.Fill; page.Visible = Count == 1; owner.Controls.Add(page); if (owner.SelectedTabPage == null) owner.SelectedTabPage = page; }
        public new void AddRange(IEnumerable<XtraTabPage> pages) { foreach (var p in pages) Add(p); }
    }

    public class TabPageChangedEventArgs : EventArgs
    {
        public TabPageChangedEventArgs(XtraTabPage prevPage, XtraTabPage page) { PrevPage = prevPage; Page = page; }
        public XtraTabPage PrevPage { get; }
        public XtraTabPage Page { get; }
    }
    public delegate void TabPageChangedEventHandler(object sender, TabPageChangedEventArgs e);

    /// <summary>Shows the selected page and hides the others; between BeginInit and EndInit a change of page raises no event.</summary>
    public class XtraTabControl : Control, ISupportInitialize
    {
        private XtraTabPage selected;
        private bool initializing;
        public XtraTabControl() { TabPages = new XtraTabPageCollection(this); }
        public XtraTabPageCollection TabPages { get; }
        public XtraTabPage SelectedTabPage
        {
            get => selected;
            set
            {
                if (selected == value) return;
                var prev = selected; selected = value;
                foreach (var p in TabPages) p.Visible = p == value;
                if (!initializing) SelectedPageChanged?.Invoke(this, new TabPageChangedEventArgs(prev, value));
            }
        }
        public int SelectedTabPageIndex { get => TabPages.IndexOf(selected); set => SelectedTabPage = TabPages[value]; }
        public event TabPageChangedEventHandler SelectedPageChanged;
        public void BeginInit() => initializing = true;
        public void EndInit() => initializing = false;
    }
}
