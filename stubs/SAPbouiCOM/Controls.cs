// Stand-in for the ERP client's UI API (SAPbouiCOM): the controls an item's Specific is (EditText, ComboBox, CheckBox,
// OptionBtn, Button, ButtonCombo, StaticText, Folder, LinkedButton, PictureBox, ...). A control holds its value in the
// data source it is bound to (DataBind), in a matrix cell, or, unbound, in itself.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;

namespace SAPbouiCOM
{
    /// <summary>
    /// Stands in for the client's item controls: Make picks a control object for an item by its
    /// type, and Show gives the text a dump prints for it. The value controls read and write
    /// through Raw, which goes to a matrix cell when CellGet is set, else to the bound data source,
    /// else to the control's own field. Dates are turned into yyyyMMdd on the way in. A write made
    /// as user input moves an OK-mode form to update mode when the item affects the form mode.
    /// ValidValues keeps value and description pairs, and Pick throws a COMException when nothing
    /// matches. Values converts between the stored text and the company's date and number formats.
    /// </summary>
    internal static class Controls
    {
        internal interface IRaises { void After(ItemEvent e); }

        internal static object Make(Item item)
        {
            switch (item.Type)
            {
                case BoFormItemTypes.it_EDIT: case BoFormItemTypes.it_EXTEDIT: return new EditText(item);
                case BoFormItemTypes.it_COMBO_BOX: return new ComboBox(item);
                case BoFormItemTypes.it_CHECK_BOX: return new CheckBox(item);
                case BoFormItemTypes.it_OPTION_BUTTON: return new OptionBtn(item);
                case BoFormItemTypes.it_BUTTON: return new Button(item);
                case BoFormItemTypes.it_BUTTON_COMBO: return new ButtonCombo(item);
                case BoFormItemTypes.it_STATIC: return new StaticText(item);
                case BoFormItemTypes.it_FOLDER: return new Folder(item);
                case BoFormItemTypes.it_LINKED_BUTTON: return new LinkedButton(item);
                case BoFormItemTypes.it_PICTURE: return new PictureBox(item);
                case BoFormItemTypes.it_PANE_COMBO_BOX: return new PaneComboBox(item);
                case BoFormItemTypes.it_ACTIVE_X: return new ActiveX(item);
                case BoFormItemTypes.it_GRID: return new Grid(item);
                case BoFormItemTypes.it_MATRIX: return new Matrix(item);
                default: return new Rectangle(item);
            }
        }

        /// <summary>The text of a control as `dump` prints it.</summary>
        internal static string Show(object specific)
        {
            switch (specific)
            {
                case EditText e: return e.Value;
                case ComboBox c: return c.Value + (c.Selected == null ? "" : " (" + c.Selected.Description + ")");
                case CheckBox c: return c.Checked ? "checked" : "unchecked";
                case OptionBtn o: return o.Selected ? "selected" : "";
                case Folder f: return f.Caption + (f.Selected ? " [selected]" : "");
                case Button b: return b.Caption;
                case ButtonCombo b: return b.Caption;
                case StaticText s: return s.Caption;
                default: return "";
            }
        }
    }

    /// <summary>The binding as the code reaches it by this name.</summary>
    public interface IDataBind
    {
        void SetBound(bool Bound, string TableName = "", string Alias = "");
    }

    public class DataBind : IDataBind
    {
        readonly Form form;
        internal DataBind(Form form) { this.form = form; }

        public bool DataBound { get; private set; }
        public string TableName { get; private set; } = "";
        public string Alias { get; private set; } = "";

        /// <summary>Binds to the user data source Alias (TableName empty) or to the field Alias of the form's DB data source TableName.</summary>
        public void SetBound(bool Bound, string TableName = "", string Alias = "")
        {
            TableName = TableName ?? ""; Alias = Alias ?? "";
            if (Bound && form != null)
            {
                if (TableName == "") _ = form.DataSources.UserDataSources[Alias];
                else form.DataSources.DBDataSources.Item(TableName).Column(Alias);
            }
            DataBound = Bound; this.TableName = TableName; this.Alias = Alias;
        }

        internal BoDataType DataType => !DataBound ? BoDataType.dt_SHORT_TEXT
            : TableName == "" ? form.DataSources.UserDataSources[Alias].DataType : form.DataSources.DBDataSources.Item(TableName).TypeOf(Alias);

        internal string Get()
        {
            if (TableName == "") return form.DataSources.UserDataSources[Alias].ValueEx;
            var db = form.DataSources.DBDataSources.Item(TableName);
            return db.Size == 0 ? "" : db.GetValue(Alias, db.Offset);
        }

        internal void Set(string v)
        {
            if (TableName == "") { form.DataSources.UserDataSources[Alias].ValueEx = v; return; }
            var db = form.DataSources.DBDataSources.Item(TableName);
            if (db.Size == 0) db.InsertRecord(0);
            db.SetValue(Alias, db.Offset, v);
        }
    }

    /// <summary>What the controls holding a value share: where the value lives.</summary>
    public abstract class ValueControl
    {
        internal readonly Item Owner;
        internal Func<string> CellGet;
        internal Action<string> CellSet;
        internal BoDataType CellType = BoDataType.dt_SHORT_TEXT;
        internal string Own = "";

        internal ValueControl(Item item) { Owner = item; DataBind = new DataBind(item?.Form); }

        public DataBind DataBind { get; }
        public Item Item => Owner;

        internal BoDataType DataType => CellGet != null ? CellType : DataBind.DataType;

        internal string Raw
        {
            get => CellGet != null ? CellGet() : DataBind.DataBound ? DataBind.Get() : Own;
            set
            {
                value = Values.Normalize(value, DataType);
                if (CellGet != null) CellSet(value);
                else if (DataBind.DataBound) DataBind.Set(value);
                else Own = value;
                if (Owner != null && Owner.AffectsFormMode && Owner.Form.Mode == BoFormMode.fm_OK_MODE && StandIn.UserInput) Owner.Form.Mode = BoFormMode.fm_UPDATE_MODE;
            }
        }
    }

    public class EditText : ValueControl
    {
        internal EditText(Item item) : base(item) { }

        /// <summary>The value as stored: dates yyyyMMdd, numbers with '.'.</summary>
        public string Value { get => Raw; set => Raw = value; }

        /// <summary>The value as the user sees it: dates in the company's date format; a number typed with the company's
        /// separators is stored with '.'.</summary>
        public string String
        {
            get => DataType == BoDataType.dt_DATE ? Values.ShowDate(Raw) : Raw;
            set => Raw = DataType <= BoDataType.dt_PERCENT ? Values.ReadNumber(value) : value;
        }

        public bool Active
        {
            get => Owner?.Focused ?? false;
            set { if (value && Owner != null) Owner.Form.ActiveItem = Owner.UniqueID; }
        }

        public string ChooseFromListUID { get; set; } = "";
        public string ChooseFromListAlias { get; set; } = "";
        public bool IsPassword { get; set; }

        /// <summary>Opens the edit text's choose-from-list, as the user's click on its picker does.</summary>
        public void ClickPicker() => Host.OpenChooseFromList(Owner.Form, Owner, ChooseFromListUID, "", -1);
    }

    public class ComboBox : ValueControl
    {
        internal ComboBox(Item item) : base(item) { }

        public ValidValues ValidValues { get; } = new ValidValues();
        public string Value => Raw;
        /// <summary>The valid value now chosen; Nothing when the value is none of them.</summary>
        public ValidValue Selected => ValidValues.Find(Raw);
        public BoExpandType ExpandType { get; set; }

        public bool Active
        {
            get => Owner?.Focused ?? false;
            set { if (value && Owner != null) Owner.Form.ActiveItem = Owner.UniqueID; }
        }

        public void Select(object Index, BoSearchKey SearchKey = BoSearchKey.psk_ByValue) => Raw = ValidValues.Pick(Index, SearchKey).Value;
        public void SelectExclusive(object Index, BoSearchKey SearchKey = BoSearchKey.psk_ByValue) => Select(Index, SearchKey);
    }

    public class CheckBox : ValueControl
    {
        internal CheckBox(Item item) : base(item) { Own = ValOff; }

        public string ValOn { get; set; } = "Y";
        public string ValOff { get; set; } = "N";
        public string Caption { get; set; } = "";
        /// <summary>Set by code to the other value, the client clicks it (its events, as inner events).</summary>
        public bool Checked { get => Raw == ValOn; set { if (value != Checked && CellGet == null && Owner != null) Host.PressByCode(Owner); else Raw = value ? ValOn : ValOff; } }
    }

    public class OptionBtn : ValueControl
    {
        internal OptionBtn(Item item) : base(item) { }
        internal string Group;

        public string ValOn { get; set; } = "1";
        public string ValOff { get; set; } = "0";
        public string Caption { get; set; } = "";

        /// <summary>Selected by code when it was not, the client clicks it (its events, as inner events).</summary>
        public bool Selected
        {
            get => Raw == ValOn;
            set
            {
                if (!value) { if (!DataBind.DataBound) Raw = ValOff; return; }
                if (!Selected) Host.PressByCode(Owner); else Choose();
            }
        }

        internal void Choose()
        {
            Raw = ValOn;
            foreach (var o in Owner.Form.Items.List.Select(i => i.Specific).OfType<OptionBtn>())
                if (o != this && o.Group != null && o.Group == Group && !(DataBind.DataBound && o.DataBind.DataBound && o.DataBind.TableName == DataBind.TableName && o.DataBind.Alias == DataBind.Alias)) o.Raw = o.ValOff;
        }

        /// <summary>Puts this button in the group of the option button ItemUID (one of a group is selected at a time).</summary>
        public void GroupWith(string ItemUID)
        {
            var other = (OptionBtn)Owner.Form.Items.Item(ItemUID).Specific;
            Group = other.Group = other.Group ?? Group ?? ItemUID;
        }
    }

    public class Folder : ValueControl
    {
        internal Folder(Item item) : base(item) { }
        internal string Group;

        public string Caption { get; set; } = "";
        public int Pane { get; set; }
        public bool AutoPaneSelection { get; set; }
        public string ValOn { get; set; } = "Y";
        public string ValOff { get; set; } = "N";
        public bool Selected { get; internal set; }

        /// <summary>Selects the folder as the user's click does (its events; the form shows the folder's pane when AutoPaneSelection is on).</summary>
        public void Select() => Host.Press(Owner.Form, Owner, false);

        public void GroupWith(string ItemUID)
        {
            var other = (Folder)Owner.Form.Items.Item(ItemUID).Specific;
            Group = other.Group = other.Group ?? Group ?? ItemUID;
        }

        internal void Choose()
        {
            foreach (var f in Owner.Form.Items.List.Select(i => i.Specific).OfType<Folder>())
                if (f == this || Group != null && f.Group == Group) f.Selected = f == this;
            if (AutoPaneSelection && Pane > 0) Owner.Form.PaneLevel = Pane;
        }
    }

    public class PictureBox : ValueControl
    {
        internal PictureBox(Item item) : base(item) { }
        public string Picture { get; set; } = "";
    }

    public class PaneComboBox : ValueControl
    {
        internal PaneComboBox(Item item) : base(item) { }
        public ValidValues ValidValues { get; } = new ValidValues();
        public ValidValue Selected => ValidValues.Find(Raw);
        public void Select(object Index, BoSearchKey SearchKey = BoSearchKey.psk_ByValue) => Raw = ValidValues.Pick(Index, SearchKey).Value;
    }

    public class Button : Controls.IRaises
    {
        internal Button(Item item) { Item = item; }
        internal bool AutoCaption = true;
        string caption = "";
        public Item Item { get; }
        public string Caption { get => caption; set { caption = value; AutoCaption = false; } }
        internal void SetCaption(string c) { caption = c; }
        public string Image { get; set; } = "";
        public int Type { get; set; }
        public event _IItemEvents_AfterEventHandler PressedAfter;
        public event _IItemEvents_AfterEventHandler ClickAfter;

        void Controls.IRaises.After(ItemEvent e)
        {
            if (e.EventType == BoEventTypes.et_ITEM_PRESSED) PressedAfter?.Invoke(this, new SBOItemEventArg(e));
            if (e.EventType == BoEventTypes.et_CLICK) ClickAfter?.Invoke(this, new SBOItemEventArg(e));
        }
    }

    public class ButtonCombo : ValueControl, Controls.IRaises
    {
        internal ButtonCombo(Item item) : base(item) { }
        public string Caption { get; set; } = "";
        public ValidValues ValidValues { get; } = new ValidValues();
        public ValidValue Selected => ValidValues.Find(Raw);
        public BoExpandType ExpandType { get; set; }
        public void Select(object Index, BoSearchKey SearchKey = BoSearchKey.psk_ByValue) => Raw = ValidValues.Pick(Index, SearchKey).Value;
        public event _IItemEvents_AfterEventHandler PressedAfter;
        public event _IItemEvents_AfterEventHandler ComboSelectAfter;

        void Controls.IRaises.After(ItemEvent e)
        {
            if (e.EventType == BoEventTypes.et_ITEM_PRESSED) PressedAfter?.Invoke(this, new SBOItemEventArg(e));
            if (e.EventType == BoEventTypes.et_COMBO_SELECT) ComboSelectAfter?.Invoke(this, new SBOItemEventArg(e));
        }
    }

    public class StaticText
    {
        internal StaticText(Item item) { Item = item; }
        public Item Item { get; }
        public string Caption { get; set; } = "";
    }

    public class LinkedButton
    {
        internal LinkedButton(Item item) { Item = item; }
        public Item Item { get; }
        public BoLinkedObject LinkedObject { get; set; } = BoLinkedObject.lf_None;
        public string LinkedObjectType { get; set; } = "";
    }

    /// <summary>An ActiveX host: no control runs in this client, so Object is Nothing.</summary>
    public class ActiveX
    {
        internal ActiveX(Item item) { Item = item; }
        public Item Item { get; }
        public string ClassID { get; set; } = "";
        public object Object => null;
    }

    public class Rectangle
    {
        internal Rectangle(Item item) { Item = item; }
        public Item Item { get; }
    }

    public class ValidValues : IEnumerable
    {
        readonly List<ValidValue> list = new List<ValidValue>();
        public int Count => list.Count;

        public ValidValue Add(string Value, string Description)
        {
            if (list.Any(v => v.Value == Value)) throw new COMException("Valid value already exists (" + Value + ")", -7010);
            var v = new ValidValue(Value, Description);
            list.Add(v);
            return v;
        }

        public ValidValue Item(object Index) => Index is string s ? Pick(s, BoSearchKey.psk_ByValue) : Pick(Index, BoSearchKey.psk_Index);

        public void Remove(object Index, BoSearchKey SearchKey = BoSearchKey.psk_ByValue) => list.Remove(Pick(Index, SearchKey));

        /// <summary>Loads the numbering series of an object (NNM1) of the company database: value the series, description its name.</summary>
        public void LoadSeries(string ObjectCode, BoSeriesMode Mode)
        {
            // Mode is ignored in this stub, so every series of the object is loaded whichever mode
            // is asked for; in the client's API the mode decides which series are offered. A
            // series already in the list is not added twice.
            foreach (var r in StandIn.Db.Query("SELECT Series, SeriesName FROM NNM1 WHERE ObjectCode = @p0 ORDER BY Series", ObjectCode).Rows)
                if (!list.Any(v => v.Value == Convert.ToString(r[0], CultureInfo.InvariantCulture)))
                    list.Add(new ValidValue(Convert.ToString(r[0], CultureInfo.InvariantCulture), Convert.ToString(r[1])));
        }

        internal ValidValue Find(string value) => list.FirstOrDefault(v => v.Value == value);

        internal ValidValue Pick(object index, BoSearchKey key)
        {
            ValidValue v;
            if (key == BoSearchKey.psk_Index) { int i = Convert.ToInt32(index); v = i >= 0 && i < list.Count ? list[i] : null; }
            else if (key == BoSearchKey.psk_ByDescription) v = list.FirstOrDefault(x => x.Description == Convert.ToString(index));
            else v = Find(Convert.ToString(index, CultureInfo.InvariantCulture));
            return v ?? throw new COMException("Item - Valid value not found (" + index + ")", -7010);
        }

        internal void Clear() => list.Clear();
        public IEnumerator GetEnumerator() => list.ToList().GetEnumerator();
    }

    public class ValidValue
    {
        internal ValidValue(string v, string d) { Value = v; Description = d ?? ""; }
        public string Value { get; }
        public string Description { get; }
    }

    /// <summary>How the client stores and shows values: dates yyyyMMdd, shown in the company's date format.</summary>
    internal static class Values
    {
        /// <summary>A data source's value before anything is written to it.</summary>
        internal static string Empty(BoDataType t) =>
            t == BoDataType.dt_SHORT_NUMBER || t == BoDataType.dt_LONG_NUMBER ? "0"
            : t == BoDataType.dt_SHORT_TEXT || t == BoDataType.dt_LONG_TEXT || t == BoDataType.dt_DATE ? "" : "0.0";

        /// <summary>A DataTable cell's value as its column's type holds it.</summary>
        internal static object Typed(object v, BoFieldsType t)
        {
            var inv = CultureInfo.InvariantCulture;
            var s = v is DateTime dt ? dt.ToString("yyyyMMdd", inv) : Convert.ToString(v, inv) ?? "";
            switch (t)
            {
                case BoFieldsType.ft_Integer: return v is int i ? i : s.Trim() == "" ? 0 : (int)Convert.ToDouble(s, inv);
                case BoFieldsType.ft_Float: return v is double d ? d : s.Trim() == "" ? 0d : Convert.ToDouble(s.Replace(',', '.'), inv);
                case BoFieldsType.ft_Date:
                    if (v is DateTime dd) return dd.Date;
                    var n = Normalize(s, BoDataType.dt_DATE);
                    return n == "" ? new DateTime(1899, 12, 30) : DateTime.ParseExact(n, "yyyyMMdd", inv);
                default: return s;
            }
        }

        /// <summary>A value as text: dates yyyyMMdd (the empty date: ""), numbers with '.'.</summary>
        internal static string Text(object v) =>
            v is DateTime d ? (d == new DateTime(1899, 12, 30) ? "" : d.ToString("yyyyMMdd", CultureInfo.InvariantCulture)) : Convert.ToString(v, CultureInfo.InvariantCulture) ?? "";

        static readonly string[] DateForms = { "yyyyMMdd", "dd/MM/yyyy", "dd.MM.yyyy", "dd-MM-yyyy", "yyyy-MM-dd", "dd/MM/yy", "d/M/yyyy" };

        internal static string Normalize(string v, BoDataType t)
        {
            v = v ?? "";
            if (t != BoDataType.dt_DATE || v.Trim() == "") return t == BoDataType.dt_DATE ? "" : v;
            if (DateTime.TryParseExact(v.Trim(), DateForms, CultureInfo.InvariantCulture, DateTimeStyles.None, out var d)) return d.ToString("yyyyMMdd");
            try { return ((DateTime)((SAPbobsCOM.SBObob)StandIn.DbCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoBridge)).Format_StringToDate(v).Fields.Item(0).Value).ToString("yyyyMMdd"); }
            catch (Exception) { throw new COMException("Invalid date " + v, -7011); }
        }

        /// <summary>A number as the user sees it (the company's thousands and decimal separators) as stored: "1.720,50" -> "1720.5".</summary>
        internal static string ReadNumber(string v)
        {
            var a = StandIn.DbCompany.GetCompanyService().GetAdminInfo();
            var t = (v ?? "").Trim();
            if (a.ThousandsSeparator != "") t = t.Replace(a.ThousandsSeparator, "");
            if (a.DecimalSeparator != "") t = t.Replace(a.DecimalSeparator, ".");
            return double.TryParse(t, NumberStyles.Float, CultureInfo.InvariantCulture, out var d) ? d.ToString(CultureInfo.InvariantCulture) : v;
        }

        internal static string ShowDate(string yyyymmdd)
        {
            if (!DateTime.TryParseExact(yyyymmdd ?? "", "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out var d)) return yyyymmdd ?? "";
            return (string)((SAPbobsCOM.SBObob)StandIn.DbCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoBridge)).Format_DateToString(d).Fields.Item(0).Value;
        }
    }
}
