// Stand-in for the ERP client's UI API (SAPbouiCOM): the open forms, a form and its items. Forms are made from the
// client's form XML (FormXml.cs); an item's Specific is the control of its type (Controls.cs, Grid.cs, Matrix.cs).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace SAPbouiCOM
{
    public class Forms : IEnumerable
    {
        internal readonly List<Form> List = new List<Form>();
        int counter;

        public int Count => List.Count;

        /// <summary>A form by its unique ID or its position.</summary>
        public Form Item(object Index)
        {
            if (Index is string uid)
                return List.FirstOrDefault(f => f.UniqueID == uid) ?? throw new COMException("Form - Invalid Form (" + uid + ")", -7020);
            int i = Convert.ToInt32(Index);
            if (i < 0 || i >= List.Count) throw new COMException("Form - Invalid Form index", -7020);
            return List[i];
        }

        public Form ActiveForm => List.LastOrDefault(f => f.Selected) ?? List.LastOrDefault();

        /// <summary>Builds the form from the XML in XmlData (or an empty one); the other parameters win over the XML.</summary>
        public Form AddEx(FormCreationParams creationPackage)
        {
            var f = FormXml.Create(StandIn.Application, creationPackage);
            StandIn.Print("  form " + f.UniqueID + " (" + f.TypeEx + ") made by the add-on");
            return f;
        }

        internal string NewUid() => "F_" + (++counter);

        internal Form Last => StandIn.LastForm != null && !StandIn.LastForm.Closed ? StandIn.LastForm : ActiveForm;

        /// <summary>What a session script names: a unique ID, a form type (the newest open form of it) or @last.</summary>
        internal Form Find(string name)
        {
            if (name == "@last") return Last ?? throw new InvalidOperationException("no form is open");
            return List.FirstOrDefault(f => f.UniqueID == name) ?? List.LastOrDefault(f => f.TypeEx == name)
                ?? throw new InvalidOperationException("no open form " + name);
        }

        /// <summary>The open forms (the add-on may close one from another thread while it walks them).</summary>
        public IEnumerator GetEnumerator() { lock (List) return List.ToList().GetEnumerator(); }
    }

    public class FormCreationParams
    {
        public string FormType { get; set; } = "";
        public string UniqueID { get; set; } = "";
        public string XmlData { get; set; } = "";
        public string ObjectType { get; set; } = "";
        public BoFormModality Modality { get; set; }
        public int BorderStyle { get; set; }
    }

    public class Form
    {
        internal Application App;
        internal bool Closed;
        internal readonly HashSet<string> DisabledMenus = new HashSet<string>();
        int pane;
        BoFormMode mode = BoFormMode.fm_OK_MODE;

        internal Form(Application app, string uid, string type)
        {
            App = app; UniqueID = uid; TypeEx = type;
            Items = new Items(this);
            DataSources = new DataSources(this);
        }

        public string UniqueID { get; }
        public string TypeEx { get; }
        public int Type => int.TryParse(TypeEx, out var t) ? t : -1;
        public string ObjectType { get; internal set; } = "";
        /// <summary>Where the key sits in the ObjectKey of its FormDataEvents (e.g. DocumentParams/DocEntry), and its field.</summary>
        internal string KeyPath = "", KeyField = "";
        public Items Items { get; }
        public DataSources DataSources { get; }
        public FormSettings Settings { get; } = new FormSettings();
        public DataBrowser DataBrowser { get; } = new DataBrowser();
        public ChooseFromLists ChooseFromLists { get; } = new ChooseFromLists();
        public string Title { get; set; } = "";
        public int Left { get; set; }
        public int Top { get; set; }
        public int Width { get; set; } = 400;
        public int Height { get; set; } = 300;
        public int ClientWidth { get => Width - 16; set => Width = value + 16; }
        public int ClientHeight { get => Height - 39; set => Height = value + 39; }
        bool visible;

        /// <summary>Whether the form is shown; a form shown becomes the active one.</summary>
        public bool Visible
        {
            get => visible;
            set { bool shown = value && !visible; visible = value; if (shown && !Closed) Select(); }
        }
        public bool Selected { get; internal set; }
        internal bool Modal;
        public string DefButton { get; set; } = "";
        public int SupportedModes { get; set; } = 15;
        public BoFormStateEnum State { get; set; } = BoFormStateEnum.fs_Restore;
        internal bool Frozen;

        public BoFormMode Mode
        {
            get => mode;
            set { mode = value; Items.OnModeChanged(); }
        }

        /// <summary>The pane shown: items with a pane range show only when it holds the pane (a folder's pane selects it).</summary>
        public int PaneLevel { get => pane; set => pane = value; }

        public string ActiveItem
        {
            get => Items.List.FirstOrDefault(i => i.Focused)?.UniqueID ?? "";
            set { foreach (var i in Items.List) i.Focused = i.UniqueID == value; }
        }

        public void Freeze(bool newVal) => Frozen = newVal;
        public void EnableFormatSearch() { }
        public void EnableMenu(string MenuUID, bool EnableFlag) { if (EnableFlag) DisabledMenus.Remove(MenuUID); else DisabledMenus.Add(MenuUID); }

        /// <summary>Makes this the active form.</summary>
        public void Select()
        {
            foreach (var f in App.Forms.List) f.Selected = f == this;
        }

        /// <summary>Closes the form as the user does: FORM_CLOSE before (the add-on may cancel it) and after, then FORM_UNLOAD
        /// before and after (the form is gone after).</summary>
        public void Close() => Host.CloseForm(App, this, true);

        internal void AfterItemEvent(ItemEvent e) => Items.List.FirstOrDefault(i => i.UniqueID == e.ItemUID)?.AfterEvent(e);
    }

    public class FormSettings
    {
        public bool Enabled { get; set; } = true;
        public string MatrixUID { get; set; } = "";
    }

    public class DataBrowser
    {
        public string BrowseBy { get; set; } = "";
    }

    public class Items : IEnumerable
    {
        readonly Form form;
        internal readonly List<Item> List = new List<Item>();
        internal Items(Form f) { form = f; }

        public int Count => List.Count;

        public Item Item(object Index)
        {
            if (Index is string uid)
                return List.FirstOrDefault(i => i.UniqueID == uid) ?? throw new COMException("Form - Item not found (" + uid + ")", -1102);
            int n = Convert.ToInt32(Index);
            if (n < 0 || n >= List.Count) throw new COMException("Form - Item index out of range", -1102);
            return List[n];
        }

        public Item Add(string UniqueID, BoFormItemTypes Type)
        {
            if (List.Any(i => i.UniqueID == UniqueID)) throw new COMException("Form - Item already exists (" + UniqueID + ")", -1101);
            var item = new Item(form, UniqueID, Type);
            List.Add(item);
            return item;
        }

        internal void OnModeChanged()
        {
            var ok = List.FirstOrDefault(i => i.UniqueID == "1")?.Specific as Button;
            if (ok != null && ok.AutoCaption) ok.SetCaption(form.Mode == BoFormMode.fm_ADD_MODE ? "Add" : form.Mode == BoFormMode.fm_UPDATE_MODE ? "Update" : form.Mode == BoFormMode.fm_FIND_MODE ? "Find" : "OK");
        }

        public IEnumerator GetEnumerator() => List.ToList().GetEnumerator();
    }

    public class Item
    {
        internal readonly Form Form;
        internal bool Focused;

        internal Item(Form form, string uid, BoFormItemTypes type)
        {
            Form = form; UniqueID = uid; Type = type;
            Specific = Controls.Make(this);
        }

        public string UniqueID { get; }
        public BoFormItemTypes Type { get; }
        public object Specific { get; }
        public int Left { get; set; }
        public int Top { get; set; }
        public int Width { get; set; } = 80;
        public int Height { get; set; } = 14;
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public int FromPane { get; set; }
        public int ToPane { get; set; }
        public string Description { get; set; } = "";
        public bool DisplayDesc { get; set; }
        public bool RightJustified { get; set; }
        public bool AffectsFormMode { get; set; } = true;
        public string LinkTo { get; set; } = "";
        public int TextStyle { get; set; }
        public int FontSize { get; set; }
        public int ForeColor { get; set; } = -1;
        public int BackColor { get; set; } = -1;

        /// <summary>Whether the user sees it: visible, and on the form's pane when it has a pane range.</summary>
        internal bool Shown => Visible && (FromPane == 0 && ToPane == 0 || Form.PaneLevel >= FromPane && Form.PaneLevel <= ToPane);

        /// <summary>A click as the user's: the client's events, and what the control does with it.</summary>
        public void Click(BoCellClickType ClickType = BoCellClickType.ct_Regular) => Host.Press(Form, this, ClickType == BoCellClickType.ct_Double);

        internal void AfterEvent(ItemEvent e) => (Specific as Controls.IRaises)?.After(e);
    }
}
