// Stand-in for the ERP client's UI API (SAPbouiCOM): reads the client's form and menu XML, as Forms.AddEx
// (FormCreationParams.XmlData) and LoadBatchActions take it:
//   <Application><forms><action type="add|update"><form uid= FormType= title= left= top= width= height= ObjectType= pane=>
//     <datasources><dbdatasources><action type="add"><datasource tablename=/>; <userdatasources><action type="add">
//       <datasource uid= type= size=/>; <DataTables><DataTable Uid=><Query>..</Query> or <Columns><Column Uid= Type= MaxLength=/>
//     <ChooseFromListCollection><action type="add"><ChooseFromList UniqueID= ObjectType= MultiSelection=/>
//     <items><action type="add|update"><item uid= type= left= top= width= height= visible= enabled= from_pane= to_pane=
//       linkto= description= AffectsFormMode=><specific caption= val_on= val_off= pane= ChooseFromListUID= ChooseFromListAlias=
//       DataTable= (a grid's table; a client's report matrix: the rows it shows) linkedObject= IsPassword=><databind databound= table= alias=/><ValidValues [query="SELECT value, description
//       ..." (the client's own lists of the company's codes)]><action type="add"><ValidValue value= description=/>; matrices: <columns><action type="add"><column uid= type= title= editable= visible= width=>
//       <databind/><ValidValues/></column>; grids: <GridColumns>[<action type="add">]<GridColumn UniqueID= Type= (16, 113, 121 or
//       gct_EditText, ...) Title= Editable= Visible= Width= ChooseFromListUID= ChooseFromListAlias= LinkedObjectType= ValOn= ValOff=>
//       <ValidValues/></GridColumn>: the settings of the DataTable's column of that UniqueID, whenever the table is set or filled
//     <DataBrowser BrowseBy=/> <Settings Enabled= MatrixUID=/>
//   The stand-in also reads value= on an unbound specific or a matrix column: its value before anything is written.
//   The client's own forms (forms/*.xml) also say where the key of their record sits in the ObjectKey of their
//   FormDataEvents, and its field of their first DB data source: <form key="DocumentParams/DocEntry" keyfield="DocEntry">.
//   <Application><Menus><action type="add"><Menu UniqueID= String= Type= FatherUID= Position= Image= Enabled=>
//     <Menus><action type="add"><Menu .../>; <action type="remove"><Menu UniqueID=/>
// Item and column types are the client's numbers (BoFormItemTypes: 16 EditText, 113 ComboBox, 128 Grid, ...).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;

namespace SAPbouiCOM
{
    internal static class FormXml
    {
        static string A(XElement e, string name) =>
            e.Attributes().FirstOrDefault(a => string.Equals(a.Name.LocalName, name, StringComparison.OrdinalIgnoreCase))?.Value;

        static int? N(XElement e, string name) => int.TryParse(A(e, name), NumberStyles.Integer, CultureInfo.InvariantCulture, out var n) ? n : (int?)null;
        static bool? B(XElement e, string name) => A(e, name) == null ? (bool?)null : A(e, name) == "1" || string.Equals(A(e, name), "true", StringComparison.OrdinalIgnoreCase) || A(e, name) == "Y";

        static IEnumerable<XElement> Actions(XElement parent, string collection, string type) =>
            parent?.Elements().Where(e => string.Equals(e.Name.LocalName, collection, StringComparison.OrdinalIgnoreCase))
                .SelectMany(c => c.Elements("action")).Where(a => (A(a, "type") ?? "add") == type).SelectMany(a => a.Elements()) ?? Enumerable.Empty<XElement>();

        /// <summary>The elements of a collection, those inside its &lt;action type="add"&gt; wrapper or without one.</summary>
        static IEnumerable<XElement> Flat(XElement coll) =>
            coll?.Elements().SelectMany(e => e.Name.LocalName != "action" ? new[] { e } : (A(e, "type") ?? "add") == "add" ? e.Elements() : Enumerable.Empty<XElement>()) ?? Enumerable.Empty<XElement>();

        static XElement Child(XElement e, string name) => e?.Elements().FirstOrDefault(c => string.Equals(c.Name.LocalName, name, StringComparison.OrdinalIgnoreCase));

        /// <summary>A new form from the creation parameters and the form XML in them.</summary>
        internal static Form Create(Application app, FormCreationParams cp)
        {
            var el = string.IsNullOrWhiteSpace(cp.XmlData) ? null
                : XDocument.Parse(cp.XmlData).Root.Descendants("form").FirstOrDefault();
            return Create(app, el, cp.UniqueID, cp.FormType, cp.ObjectType, cp.Modality == BoFormModality.fm_Modal);
        }

        internal static Form Create(Application app, XElement el, string uid, string type, string objectType, bool modal)
        {
            uid = !string.IsNullOrEmpty(uid) ? uid : el != null && !string.IsNullOrEmpty(A(el, "uid")) ? A(el, "uid") : app.Forms.NewUid();
            type = !string.IsNullOrEmpty(type) ? type : el != null ? A(el, "FormType") ?? A(el, "type") ?? "" : "";
            if (app.Forms.List.Any(f => f.UniqueID == uid)) throw new COMException("Form - Already exists (" + uid + ")", -10);
            var form = new Form(app, uid, type) { Modal = modal };
            lock (app.Forms.List) app.Forms.List.Add(form);
            try { if (el != null) Apply(form, el); }
            catch { lock (app.Forms.List) app.Forms.List.Remove(form); throw; }
            if (!string.IsNullOrEmpty(objectType)) form.ObjectType = objectType;
            StandIn.LastForm = form;
            return form;
        }

        /// <summary>Applies a form element to a form: its properties, data sources, lists, items.</summary>
        static void Apply(Form f, XElement el)
        {
            if (A(el, "title") != null) f.Title = A(el, "title");
            f.Left = N(el, "left") ?? f.Left; f.Top = N(el, "top") ?? f.Top;
            f.Width = N(el, "width") ?? f.Width; f.Height = N(el, "height") ?? f.Height;
            if (N(el, "client_width") is int cw) f.ClientWidth = cw;
            if (N(el, "client_height") is int ch) f.ClientHeight = ch;
            f.PaneLevel = N(el, "pane") ?? f.PaneLevel;
            f.Visible = B(el, "visible") ?? f.Visible;
            if (A(el, "ObjectType") is string ot && ot != "" && ot != "-1") f.ObjectType = ot;
            if (A(el, "default_button") is string db) f.DefButton = db;
            f.KeyPath = A(el, "key") ?? f.KeyPath;
            f.KeyField = A(el, "keyfield") ?? f.KeyPath.Split('/').Last();
            if (N(el, "mode") is int mode) f.Mode = (BoFormMode)mode;

            var ds = Child(el, "datasources");
            foreach (var d in Actions(ds, "dbdatasources", "add")) f.DataSources.DBDataSources.Add(A(d, "tablename"));
            foreach (var d in Actions(ds, "userdatasources", "add")) f.DataSources.UserDataSources.Add(A(d, "uid"), (BoDataType)(N(d, "type") ?? 9), N(d, "size") ?? 254);
            foreach (var d in Child(ds, "DataTables")?.Elements() ?? Enumerable.Empty<XElement>())
            {
                var t = f.DataSources.DataTables.Add(A(d, "Uid"));
                foreach (var c in Child(d, "Columns")?.Elements() ?? Enumerable.Empty<XElement>())
                    t.Columns.Add(A(c, "Uid"), (BoFieldsType)(N(c, "Type") ?? 1), N(c, "MaxLength") ?? 254);
                var q = Child(d, "Query")?.Value;
                if (!string.IsNullOrWhiteSpace(q)) t.ExecuteQuery(q);
            }
            foreach (var c in Actions(el, "ChooseFromListCollection", "add"))
            {
                if (A(c, "UniqueID") == "-1") continue;
                var l = f.ChooseFromLists.Add(new ChooseFromListCreationParams { UniqueID = A(c, "UniqueID"), ObjectType = A(c, "ObjectType") ?? "", MultiSelection = B(c, "MultiSelection") ?? false });
                var conds = new Conditions();
                foreach (var k in Child(c, "conditions")?.Elements() ?? Enumerable.Empty<XElement>())
                {
                    var x = conds.Add();
                    x.Alias = A(k, "alias") ?? ""; x.CondVal = A(k, "cond_value") ?? "";
                    x.Operation = (BoConditionOperation)(N(k, "operation") ?? 1);
                }
                l.SetConditions(conds);
            }
            foreach (var i in Actions(el, "items", "add")) ApplyItem(f, f.Items.Add(A(i, "uid"), (BoFormItemTypes)(N(i, "type") ?? 8)), i);
            foreach (var i in Actions(el, "items", "update")) ApplyItem(f, f.Items.Item(A(i, "uid")), i);
            foreach (var i in Actions(el, "items", "remove")) f.Items.List.Remove(f.Items.Item(A(i, "uid")));
            if (Child(el, "DataBrowser") is XElement br) f.DataBrowser.BrowseBy = A(br, "BrowseBy") ?? "";
            if (Child(el, "Settings") is XElement st) { f.Settings.Enabled = B(st, "Enabled") ?? true; f.Settings.MatrixUID = A(st, "MatrixUID") ?? ""; }
            var b1 = f.Items.List.FirstOrDefault(i => i.UniqueID == "1")?.Specific as Button;
            if (b1 != null && b1.AutoCaption) f.Mode = f.Mode;
        }

        static void ApplyItem(Form f, Item it, XElement e)
        {
            it.Left = N(e, "left") ?? it.Left; it.Top = N(e, "top") ?? it.Top;
            it.Width = N(e, "width") ?? it.Width; it.Height = N(e, "height") ?? it.Height;
            it.Visible = B(e, "visible") ?? it.Visible; it.Enabled = B(e, "enabled") ?? it.Enabled;
            it.FromPane = N(e, "from_pane") ?? it.FromPane; it.ToPane = N(e, "to_pane") ?? it.ToPane;
            it.Description = A(e, "description") ?? it.Description; it.LinkTo = A(e, "linkto") ?? it.LinkTo;
            it.DisplayDesc = B(e, "disp_desc") ?? it.DisplayDesc; it.RightJustified = B(e, "right_just") ?? it.RightJustified;
            it.AffectsFormMode = B(e, "AffectsFormMode") ?? it.AffectsFormMode;
            it.TextStyle = N(e, "text_style") ?? it.TextStyle; it.FontSize = N(e, "font_size") ?? it.FontSize;
            var s = Child(e, "specific");
            if (s == null) return;
            var caption = A(s, "caption");
            switch (it.Specific)
            {
                case EditText t:
                    t.ChooseFromListUID = A(s, "ChooseFromListUID") ?? t.ChooseFromListUID;
                    t.ChooseFromListAlias = A(s, "ChooseFromListAlias") ?? t.ChooseFromListAlias;
                    t.IsPassword = B(s, "IsPassword") ?? t.IsPassword;
                    break;
                case CheckBox c: c.Caption = caption ?? c.Caption; c.ValOn = A(s, "val_on") ?? c.ValOn; c.ValOff = A(s, "val_off") ?? c.ValOff; c.Own = c.ValOff; break;
                case OptionBtn o: o.Caption = caption ?? o.Caption; o.ValOn = A(s, "val_on") ?? o.ValOn; o.ValOff = A(s, "val_off") ?? o.ValOff; break;
                case Folder d: d.Caption = caption ?? d.Caption; d.Pane = N(s, "pane") ?? d.Pane; d.AutoPaneSelection = B(s, "AutoPaneSelection") ?? d.AutoPaneSelection; break;
                case Button b: if (caption != null) { if (it.UniqueID == "1") b.SetCaption(caption); else b.Caption = caption; } break;
                case ButtonCombo bc: bc.Caption = caption ?? bc.Caption; break;
                case StaticText st: st.Caption = caption ?? st.Caption; break;
                case LinkedButton lb: if (N(s, "linkedObject") is int lo) lb.LinkedObject = (BoLinkedObject)lo; lb.LinkedObjectType = A(s, "LinkedObjectType") ?? lb.LinkedObjectType; break;
                case Grid g:
                    if (A(s, "DataTable") is string dt && dt != "") g.DataTable = f.DataSources.DataTables.Item(dt);
                    foreach (var c in Flat(Child(s, "GridColumns")))
                    {
                        var col = new GridColumnObject(g, A(c, "UniqueID"));
                        if (Enum.TryParse<BoGridColumnType>(A(c, "Type") ?? "", true, out var gt)) col.Type = gt;
                        col.TitleObject.Caption = A(c, "Title") ?? col.TitleObject.Caption; col.Description = A(c, "Description") ?? "";
                        col.Editable = B(c, "Editable") ?? true; col.Visible = B(c, "Visible") ?? true; col.Width = N(c, "Width") ?? col.Width;
                        col.ChooseFromListUID = A(c, "ChooseFromListUID") ?? ""; col.ChooseFromListAlias = A(c, "ChooseFromListAlias") ?? "";
                        col.LinkedObjectType = A(c, "LinkedObjectType") ?? ""; col.ValOn = A(c, "ValOn") ?? "Y"; col.ValOff = A(c, "ValOff") ?? "N";
                        foreach (var v in Flat(Child(c, "ValidValues"))) col.ValidValues.Add(A(v, "value") ?? A(v, "Value"), A(v, "description") ?? A(v, "Description") ?? "");
                        g.Preset[col.UniqueID] = col;
                    }
                    g.Rebuild();
                    break;
                case Matrix m:
                    if (A(s, "DataTable") is string mdt && mdt != "") m.Source = f.DataSources.DataTables.Item(mdt);
                    foreach (var c in Actions(s, "columns", "add"))
                    {
                        var col = m.Columns.Add(A(c, "uid"), (BoFormItemTypes)(N(c, "type") ?? 16));
                        col.TitleObject.Caption = A(c, "title") ?? col.TitleObject.Caption;
                        col.Description = A(c, "description") ?? ""; col.Visible = B(c, "visible") ?? true; col.Editable = B(c, "editable") ?? true;
                        col.Width = N(c, "width") ?? col.Width; col.ValOn = A(c, "val_on") ?? col.ValOn; col.ValOff = A(c, "val_off") ?? col.ValOff;
                        col.ChooseFromListUID = A(c, "ChooseFromListUID") ?? ""; col.ChooseFromListAlias = A(c, "ChooseFromListAlias") ?? "";
                        col.Default = A(c, "value") ?? "";
                        Bind(col.DataBind, Child(c, "databind"));
                        foreach (var v in Actions(c, "ValidValues", "add")) col.ValidValues.Add(A(v, "value"), A(v, "description"));
                    }
                    break;
            }
            var vv = it.Specific is ComboBox cb ? cb.ValidValues : it.Specific is ButtonCombo bcb ? bcb.ValidValues : it.Specific is PaneComboBox pc ? pc.ValidValues : null;
            if (vv != null) foreach (var v in Actions(s, "ValidValues", "add")) vv.Add(A(v, "value"), A(v, "description"));
            if (vv != null && Child(s, "ValidValues") is XElement vq && A(vq, "query") is string q)
            {
                var rs = (SAPbobsCOM.Recordset)StandIn.DbCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset);
                for (rs.DoQuery(q); !rs.EoF; rs.MoveNext()) vv.Add(Convert.ToString(rs.Fields.Item(0).Value), Convert.ToString(rs.Fields.Item(1).Value));
            }
            if (it.Specific is ValueControl vc) { Bind(vc.DataBind, Child(s, "databind")); if (A(s, "value") is string v0) vc.Own = v0; }
        }

        static void Bind(DataBind b, XElement e)
        {
            if (e != null && (B(e, "databound") ?? false)) b.SetBound(true, A(e, "table") ?? "", A(e, "alias") ?? "");
        }

        /// <summary>Runs a batch: forms to add or update (by uid), menus to add or remove.</summary>
        internal static void LoadBatch(Application app, string xml)
        {
            var root = XDocument.Parse(xml).Root;
            foreach (var f in Actions(root, "forms", "add")) Create(app, f, null, null, null, false);
            foreach (var f in Actions(root, "forms", "update")) Apply(app.Forms.Item(A(f, "uid")), f);
            LoadMenus(app.Menus, root);
        }

        internal static void LoadMenus(Menus root, string xml) => LoadMenus(root, XDocument.Parse(xml).Root);

        static void LoadMenus(Menus root, XElement el)
        {
            foreach (var m in Actions(el, "Menus", "add"))
            {
                var father = A(m, "FatherUID");
                var under = string.IsNullOrEmpty(father) ? root : root.Item(father).SubMenus;
                var item = under.Add(A(m, "UniqueID"), A(m, "String") ?? "", (BoMenuType)(N(m, "Type") ?? 1), N(m, "Position") ?? under.Count);
                item.Enabled = B(m, "Enabled") ?? true; item.Image = A(m, "Image") ?? "";
                item.OpensForm = A(m, "form") ?? "";
                foreach (var sub in Actions(m, "Menus", "add")) sub.SetAttributeValue("FatherUID", item.UID);
                LoadMenus(root, m);
            }
            foreach (var m in Actions(el, "Menus", "remove")) if (root.Exists(A(m, "UniqueID"))) root.RemoveEx(A(m, "UniqueID"));
        }
    }
}
