// Stand-in for the ERP client's UI API (SAPbouiCOM): what the client hands the add-on's handlers with each event.
namespace SAPbouiCOM
{
    public delegate void _IApplicationEvents_ItemEventEventHandler(string FormUID, ref ItemEvent pVal, ref bool BubbleEvent);
    public delegate void _IApplicationEvents_MenuEventEventHandler(ref MenuEvent pVal, ref bool BubbleEvent);
    public delegate void _IApplicationEvents_RightClickEventEventHandler(ref ContextMenuInfo eventInfo, ref bool BubbleEvent);
    public delegate void _IApplicationEvents_FormDataEventEventHandler(ref BusinessObjectInfo BusinessObjectInfo, ref bool BubbleEvent);
    public delegate void _IApplicationEvents_AppEventEventHandler(BoAppEventTypes EventType);
    public delegate void _IItemEvents_AfterEventHandler(object sboObject, SBOItemEventArg pVal);

    /// <summary>What a choose-from-list reports: the list, and the rows chosen (Nothing when the list was cancelled).</summary>
    public interface ChooseFromListEvent
    {
        BoEventTypes EventType { get; }
        string FormUID { get; }
        string ItemUID { get; }
        string ColUID { get; }
        int Row { get; }
        bool BeforeAction { get; }
        string ChooseFromListUID { get; }
        DataTable SelectedObjects { get; }
    }

    public interface IChooseFromListEvent : ChooseFromListEvent { }

    /// <summary>
    /// Unlike the library's ItemEvent, which also reports FormTypeCount, this stub has no such
    /// property.
    /// </summary>
    public class ItemEvent : IChooseFromListEvent
    {
        public BoEventTypes EventType { get; internal set; }
        public string FormUID { get; internal set; } = "";
        public string FormTypeEx { get; internal set; } = "";
        public int FormType => int.TryParse(FormTypeEx, out var t) ? t : 0;
        public int FormMode { get; internal set; }
        public string ItemUID { get; internal set; } = "";
        public string ColUID { get; internal set; } = "";
        public int Row { get; internal set; } = -1;
        public bool BeforeAction { get; internal set; }
        public bool ActionSuccess { get; internal set; }
        public bool InnerEvent { get; internal set; }
        public bool ItemChanged { get; internal set; }
        public int CharPressed { get; internal set; }
        public BoModifiersEnum Modifiers { get; internal set; }
        public string ChooseFromListUID { get; internal set; } = "";
        public DataTable SelectedObjects { get; internal set; }
    }

    public class SBOItemEventArg
    {
        public BoEventTypes EventType { get; internal set; }
        public string FormUID { get; internal set; } = "";
        public string ItemUID { get; internal set; } = "";
        public string ColUID { get; internal set; } = "";
        public int Row { get; internal set; } = -1;
        public bool BeforeAction { get; internal set; }
        public bool ActionSuccess { get; internal set; }
        public bool InnerEvent { get; internal set; }
        public bool ItemChanged { get; internal set; }
        public BoModifiersEnum Modifiers { get; internal set; }

        internal SBOItemEventArg(ItemEvent e)
        {
            EventType = e.EventType; FormUID = e.FormUID; ItemUID = e.ItemUID; ColUID = e.ColUID; Row = e.Row;
            BeforeAction = e.BeforeAction; ActionSuccess = e.ActionSuccess; InnerEvent = e.InnerEvent; ItemChanged = e.ItemChanged; Modifiers = e.Modifiers;
        }
    }

    public class MenuEvent
    {
        public string MenuUID { get; internal set; } = "";
        public bool BeforeAction { get; internal set; }
        public bool InnerEvent { get; internal set; }
    }

    public class ContextMenuInfo
    {
        public BoEventTypes EventType => BoEventTypes.et_RIGHT_CLICK;
        public string FormUID { get; internal set; } = "";
        public string ItemUID { get; internal set; } = "";
        public string ColUID { get; internal set; } = "";
        public int Row { get; internal set; } = -1;
        public bool BeforeAction { get; internal set; }
        public bool ActionSuccess { get; internal set; }
    }

    public class BusinessObjectInfo
    {
        public BoEventTypes EventType { get; internal set; }
        public string FormUID { get; internal set; } = "";
        public string FormTypeEx { get; internal set; } = "";
        public bool BeforeAction { get; internal set; }
        public bool ActionSuccess { get; internal set; }
        /// <summary>The business object's type, e.g. "13" for invoices.</summary>
        public string Type { get; internal set; } = "";
        /// <summary>The key as the client gives it: an XML document naming the key field and its value.</summary>
        public string ObjectKey { get; internal set; } = "";
    }
}
