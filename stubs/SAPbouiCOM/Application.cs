// Stand-in for the ERP client's UI API (SAPbouiCOM): the connection (SboGuiApi), the client (Application) and the
// events it raises to the handlers the add-on attached, honouring BubbleEvent and the event filters (SetFilter).
// Every event that reaches a handler is printed (StandIn.Output), so that a person can read what a session did.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace SAPbouiCOM
{
    public interface ISboGuiApi
    {
        string AddonIdentifier { get; set; }
        void Connect(string ConnectionString);
        Application GetApplication(int Index = -1);
    }

    public class SboGuiApi : ISboGuiApi
    {
        public string AddonIdentifier { get; set; } = "";

        /// <summary>Any connection string the client gave the add-on is accepted; an empty one is refused as the client refuses it.</summary>
        public void Connect(string ConnectionString)
        {
            if (string.IsNullOrWhiteSpace(ConnectionString)) throw new COMException("Connection - Could not find SBO that match the connection string", -7200);
            StandIn.Connected();
        }

        public Application GetApplication(int Index = -1) => StandIn.Application ?? throw new COMException("Connection - Not connected", -7200);
    }

    public class Application
    {
        public event _IApplicationEvents_ItemEventEventHandler ItemEvent;
        public event _IApplicationEvents_MenuEventEventHandler MenuEvent;
        public event _IApplicationEvents_RightClickEventEventHandler RightClickEvent;
        public event _IApplicationEvents_FormDataEventEventHandler FormDataEvent;
        public event _IApplicationEvents_AppEventEventHandler AppEvent;

        EventFilters filters;

        public Forms Forms { get; } = new Forms();
        public Menus Menus { get; } = Menus.Host();
        public StatusBar StatusBar { get; } = new StatusBar();
        public Desktop Desktop { get; } = new Desktop();
        public Company Company { get; } = new Company();
        public BoClientType ClientType => StandIn.ClientType;
        /// <summary>
        /// Always the default skin in this stub, whereas the real client reports the skin style the
        /// user has chosen.
        /// </summary>
        public BoSkinStyleEnum SkinStyle => BoSkinStyleEnum.sks_Default;
        public bool MetadataAutoRefresh { get; set; } = true;

        internal Application() { }

        public object CreateObject(BoCreatableObjectType Object)
        {
            switch (Object)
            {
                case BoCreatableObjectType.cot_FormCreationParams: return new FormCreationParams();
                case BoCreatableObjectType.cot_ChooseFromListCreationParams: return new ChooseFromListCreationParams();
                // Any object type other than the two creation-parameter types gives an empty
                // Conditions here, whereas the real UI API creates the object type asked for.
                default: return new Conditions();
            }
        }

        /// <summary>A copy of the filters in force (changing it changes nothing until SetFilter).</summary>
        public EventFilters GetFilter() => filters?.Copy() ?? new EventFilters();

        /// <summary>Nothing lets every event through; otherwise only the listed event types (et_ALL_EVENTS: all) on the listed form types (none listed: all).</summary>
        public void SetFilter(EventFilters Filter = null) => filters = Filter?.Copy();

        internal bool Passes(BoEventTypes type, params string[] formTypes) =>
            filters == null || filters.Cast<EventFilter>().Any(f => (f.EventType == type || f.EventType == BoEventTypes.et_ALL_EVENTS)
                && (f.Count == 0 || f.Cast<FormType>().Any(t => formTypes.Contains(t.StringValue))));

        public void LoadBatchActions(ref string XmlStr) => FormXml.LoadBatch(this, XmlStr);

        /// <summary>Prints the message; the answer is the session script's (an `answer` action), else the default button.</summary>
        public int MessageBox(string Text, int DefaultBtn = 1, string Btn1Caption = "Ok", string Btn2Caption = "", string Btn3Caption = "") =>
            Host.MessageBox(this, Text, DefaultBtn, new[] { Btn1Caption, Btn2Caption, Btn3Caption });

        public void ActivateMenuItem(string MenuUID) => Host.Menu(this, MenuUID, true);

        /// <summary>
        /// An empty body in this stub: no message is removed, unlike the real client, which
        /// suppresses the given Windows message.
        /// </summary>
        public void RemoveWindowsMessage(BoWindowsMessageType lMessage, bool allMessages) { }

        public void SendFileToBrowser(string FilePath) => StandIn.Print("  file sent to the browser: " + FilePath);

        /// <summary>Opens the client's own form of a business object (as a linked button does).</summary>
        public Form OpenForm(BoFormObjectEnum FormObjectType, string ObjectType, string ObjectKey) =>
            Host.OpenObject(this, FormObjectType == BoFormObjectEnum.fo_UserDefinedObject ? ObjectType : ((int)FormObjectType).ToString(), ObjectKey);

        // ---- raising events ----

        static string Where(Form f) => f == null ? "" : f.UniqueID + " (" + f.TypeEx + ")";

        /// <summary>Prints the event, then hands it to each handler in turn (one failing does not stop the others).</summary>
        static bool Deliver(string what, bool? before, Delegate d, Func<Delegate, bool, bool> call)
        {
            StandIn.Print("  " + what + (before == null ? "" : before.Value ? " before" : " after"));
            bool bubble = true;
            foreach (var h in d.GetInvocationList())
            {
                try { bubble = call(h, bubble); }
                catch (Exception ex) { StandIn.Print("  the add-on's handler failed: " + ex); }
            }
            if (!bubble) StandIn.Print("    cancelled by the add-on");
            return bubble;
        }

        internal bool RaiseItem(Form f, ItemEvent e)
        {
            e.FormUID = f.UniqueID; e.FormTypeEx = f.TypeEx; e.FormMode = (int)f.Mode; e.InnerEvent |= Host.Inner;
            if (!Passes(e.EventType, f.TypeEx) || ItemEvent == null) { f.AfterItemEvent(e); return true; }
            var bubble = Deliver("ItemEvent " + e.EventType + " " + Where(f) + (e.ItemUID == "" ? "" : " item " + e.ItemUID) + (e.ColUID == "" ? "" : " col " + e.ColUID)
                + (e.Row < 0 ? "" : " row " + e.Row), e.BeforeAction, ItemEvent, (h, b) => { ((_IApplicationEvents_ItemEventEventHandler)h)(e.FormUID, ref e, ref b); return b; });
            if (!e.BeforeAction) f.AfterItemEvent(e);
            return bubble;
        }

        /// <summary>An event of a form before the client's action and, when no handler cancelled it, after it.</summary>
        internal bool RaiseItemPair(Form f, BoEventTypes type, string item, Action action, string col = "", int row = -1, bool changed = false)
        {
            if (!RaiseItem(f, new ItemEvent { EventType = type, ItemUID = item, ColUID = col, Row = row, BeforeAction = true, ItemChanged = changed })) return false;
            action?.Invoke();
            if (f.Closed) return true;
            RaiseItem(f, new ItemEvent { EventType = type, ItemUID = item, ColUID = col, Row = row, ActionSuccess = true, ItemChanged = changed });
            return true;
        }

        internal bool RaiseMenu(string menuUid, bool before)
        {
            var active = Forms.ActiveForm;
            if (!Passes(BoEventTypes.et_MENU_CLICK, "169", active?.TypeEx ?? "169") || MenuEvent == null) return true;
            var e = new MenuEvent { MenuUID = menuUid, BeforeAction = before };
            return Deliver("MenuEvent " + menuUid + (active == null ? "" : " on " + Where(active)), before, MenuEvent,
                (h, b) => { ((_IApplicationEvents_MenuEventEventHandler)h)(ref e, ref b); return b; });
        }

        internal bool RaiseRightClick(Form f, ContextMenuInfo e)
        {
            e.FormUID = f.UniqueID;
            if (!Passes(BoEventTypes.et_RIGHT_CLICK, f.TypeEx) || RightClickEvent == null) return true;
            return Deliver("RightClickEvent " + Where(f) + (e.ItemUID == "" ? "" : " item " + e.ItemUID) + (e.Row < 0 ? "" : " row " + e.Row), e.BeforeAction, RightClickEvent,
                (h, b) => { ((_IApplicationEvents_RightClickEventEventHandler)h)(ref e, ref b); return b; });
        }

        internal bool RaiseFormData(Form f, BoEventTypes type, bool before, string objectKey, bool success = true)
        {
            if (!Passes(type, f.TypeEx) || FormDataEvent == null) return true;
            var e = new BusinessObjectInfo { EventType = type, FormUID = f.UniqueID, FormTypeEx = f.TypeEx, BeforeAction = before, ActionSuccess = !before && success, Type = f.ObjectType, ObjectKey = objectKey };
            return Deliver("FormDataEvent " + type + " " + Where(f) + " key " + objectKey, before, FormDataEvent,
                (h, b) => { ((_IApplicationEvents_FormDataEventEventHandler)h)(ref e, ref b); return b; });
        }

        internal void RaiseApp(BoAppEventTypes type)
        {
            if (AppEvent != null) Deliver("AppEvent " + type, null, AppEvent, (h, b) => { ((_IApplicationEvents_AppEventEventHandler)h)(type); return b; });
        }
    }

    public class EventFilters : IEnumerable
    {
        readonly List<EventFilter> list = new List<EventFilter>();
        public int Count => list.Count;
        public EventFilter Add(BoEventTypes EventType) { var f = new EventFilter(EventType); list.Add(f); return f; }
        public void Reset() => list.Clear();
        public IEnumerator GetEnumerator() => list.ToList().GetEnumerator();

        internal EventFilters Copy()
        {
            var c = new EventFilters();
            foreach (var f in list) { var n = c.Add(f.EventType); foreach (FormType t in f) n.AddEx(t.StringValue); }
            return c;
        }
    }

    public class EventFilter : IEnumerable
    {
        readonly List<FormType> types = new List<FormType>();
        internal EventFilter(BoEventTypes t) { EventType = t; }
        public BoEventTypes EventType { get; }
        public int Count => types.Count;
        public FormType AddEx(string FormType) { var t = new FormType(FormType); types.Add(t); return t; }
        public void RemoveEx(string FormType) => types.RemoveAll(t => t.StringValue == FormType);
        public IEnumerator GetEnumerator() => types.ToList().GetEnumerator();
    }

    public class FormType
    {
        internal FormType(string s) { StringValue = s; }
        public string StringValue { get; }
    }

    /// <summary>The client's company: the login it hands the data API (the data API stand-in's company and user).</summary>
    public class Company
    {
        public string GetConnectionContext(string sCookie) => SAPbobsCOM.StandIn.LoginContext(SAPbobsCOM.StandIn.CompanyDB, SAPbobsCOM.StandIn.UserName);
        /// <summary>The installation and system of this stand-in client; a licence issued for a real installation never names them.</summary>
        public string InstallationId => "STAND-IN";
        public string SystemId => "STAND-IN";
    }

    public class Desktop
    {
        public int Width { get; set; } = 1280;
        public int Height { get; set; } = 800;
        public string Title { get; set; } = "ERP client (stand-in)";
    }

    public class StatusBar
    {
        /// <summary>
        /// The text goes only to the session printout and Seconds is ignored, whereas the real
        /// client shows the message in its status bar for that time.
        /// </summary>
        public void SetText(string Text, BoMessageTime Seconds = BoMessageTime.bmt_Short, BoStatusBarMessageType Type = BoStatusBarMessageType.smt_Error)
        {
            if (!string.IsNullOrEmpty(Text)) StandIn.Print("  StatusBar [" + Type + "] " + Text);
        }

        /// <summary>
        /// Stoppable is ignored in this stub, whereas the real client lets the user stop a progress
        /// bar created as stoppable.
        /// </summary>
        public ProgressBar CreateProgressBar(string Text, int Maximum, bool Stoppable)
        {
            StandIn.Print("  ProgressBar " + Text);
            return new ProgressBar { Text = Text, Maximum = Maximum };
        }
    }

    public class ProgressBar
    {
        public string Text { get; set; }
        public int Value { get; set; }
        public int Maximum { get; set; }
        /// <summary>
        /// Does nothing in this stub, whereas in the real client Stop closes the progress bar.
        /// </summary>
        public void Stop() { }
    }
}
