// Stand-in for the ERP client's UI API (SAPbouiCOM): what the client itself does when the user (the session script)
// or the add-on acts: opening its own forms (forms/*.xml), pressing, typing, choosing, closing, message boxes,
// menus and choose-from-lists, with the events each raises, in the client's order (before, the client's action, after).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security;
using System.Xml.Linq;

namespace SAPbouiCOM
{
    internal static partial class Host
    {
        /// <summary>The choose-from-list a client list form was opened for.</summary>
        internal sealed class Cfl { public Form Source; public string Item, Col; public int Row; public ChooseFromList List; public char[] Kinds; }

        static readonly Dictionary<Form, Cfl> lists = new Dictionary<Form, Cfl>();

        // ---- the client's own forms ----

        /// <summary>Opens the client's form of that type (FORM_LOAD before, when the add-on may extend it, and after); what it
        /// shows may be set before FORM_LOAD (prepare).</summary>
        internal static Form OpenHostForm(Application app, string formType, Action<Form> prepare = null)
        {
            var xml = StandIn.Resource(formType + ".xml") ?? throw new InvalidOperationException("the stand-in defines no form " + formType + " (stubs/SAPbouiCOM/forms)");
            var el = XDocument.Parse(xml).Root.Descendants("form").First();
            var f = FormXml.Create(app, el, null, formType, null, false);
            if (f.ObjectType == "")
            {
                // A list of the client's (series, reports): all the rows of its tables.
                foreach (DBDataSource d in f.DataSources.DBDataSources) d.Query();
                foreach (var m in Matrices(f)) m.LoadFromDataSource();
            }
            else
            {
                // A business object's form opens on a new record: an empty one, a first empty line.
                if (f.Mode == BoFormMode.fm_OK_MODE) f.Mode = BoFormMode.fm_ADD_MODE;
                foreach (DBDataSource d in f.DataSources.DBDataSources) if (d.Size == 0) d.InsertRecord(0);
                foreach (var m in Matrices(f)) if (m.RowCount == 0) m.AddRow();
            }
            prepare?.Invoke(f);
            StandIn.Print("  form " + f.UniqueID + " (" + formType + ") opened: " + f.Title);
            if (!app.RaiseItem(f, new ItemEvent { EventType = BoEventTypes.et_FORM_LOAD, BeforeAction = true }))
            {
                lock (app.Forms.List) app.Forms.List.Remove(f);
                f.Closed = true;
                return null;
            }
            f.Visible = true;
            f.Select();
            app.RaiseItem(f, new ItemEvent { EventType = BoEventTypes.et_FORM_LOAD, ActionSuccess = true });
            app.RaiseItem(f, new ItemEvent { EventType = BoEventTypes.et_FORM_ACTIVATE, ActionSuccess = true });
            return f;
        }

        /// <summary>The client's form of a business object, showing the record of that key (as a linked button opens it).</summary>
        internal static Form OpenObject(Application app, string objectType, string key)
        {
            if (objectType == "112") return OpenDraft(app, key);
            var type = StandIn.HostFormOf(objectType) ?? throw new COMException("The stand-in defines no form for object " + objectType, -7050);
            var f = OpenHostForm(app, type);
            if (f != null && !string.IsNullOrEmpty(key))
            {
                var db = KeySource(f, out var alias);
                var c = new Conditions();
                var k = c.Add(); k.Alias = alias; k.CondVal = key;
                db.Query(c);
                if (db.Size == 0) { db.InsertRecord(0); app.StatusBar.SetText("No matching records found"); }
                else Loaded(f);
            }
            return f;
        }

        static IEnumerable<Matrix> Matrices(Form f) => f.Items.List.Select(i => i.Specific).OfType<Matrix>();

        /// <summary>A record was found: its lines (the other DB data sources with the key field) and matrices follow, the form
        /// goes to OK mode, FORM_DATA_LOAD is raised.</summary>
        static void Loaded(Form f)
        {
            var head = KeySource(f, out var alias);
            var key = head.GetValue(alias, 0);
            foreach (DBDataSource d in f.DataSources.DBDataSources)
                if (d != head && StandIn.Db.ColumnExists(d.TableName, alias))
                {
                    var c = new Conditions();
                    var k = c.Add(); k.Alias = alias; k.CondVal = key;
                    d.Query(c);
                }
            foreach (var m in Matrices(f)) m.LoadFromDataSource();
            f.Mode = BoFormMode.fm_OK_MODE;
            f.App.RaiseFormData(f, BoEventTypes.et_FORM_DATA_LOAD, true, ObjectKey(f));
            f.App.RaiseFormData(f, BoEventTypes.et_FORM_DATA_LOAD, false, ObjectKey(f));
        }

        /// <summary>The DB data source and field of a form's record key: its first DB data source and its key field (else its
        /// DataBrowser item's binding, else the data source's first field).</summary>
        static DBDataSource KeySource(Form f, out string alias)
        {
            var db = f.DataSources.DBDataSources.Item(0);
            var item = f.Items.List.FirstOrDefault(i => i.UniqueID == f.DataBrowser.BrowseBy)?.Specific as ValueControl;
            alias = f.KeyField != "" ? f.KeyField : item != null && item.DataBind.DataBound && item.DataBind.TableName != "" ? item.DataBind.Alias
                : StandIn.Db.Query("SELECT * FROM \"" + db.TableName + "\" WHERE 1 = 0").Names[0];
            return db;
        }

        /// <summary>The key as the client hands it: &lt;DocumentParams&gt;&lt;DocEntry&gt;15&lt;/DocEntry&gt;&lt;/DocumentParams&gt; (its path from the form).</summary>
        static string ObjectKey(Form f)
        {
            if (f.DataSources.DBDataSources.Count == 0) return "";
            var db = KeySource(f, out var alias);
            var v = db.Size == 0 ? "" : db.GetValue(alias, db.Offset);
            var path = (f.KeyPath != "" ? f.KeyPath : "Params/" + alias).Split('/');
            return "<?xml version=\"1.0\" encoding=\"UTF-16\" ?>" + string.Concat(path.Select(p => "<" + p + ">")) + SecurityElement.Escape(v)
                + string.Concat(path.Reverse().Select(p => "</" + p + ">"));
        }

        /// <summary>The client has added the form's record under that key (its saving of its own objects is not rebuilt: the
        /// record is seeded as the client writes it): the key goes to the key field, FORM_DATA_ADD after is raised.</summary>
        internal static void Added(Form f, string key)
        {
            var db = KeySource(f, out var alias);
            if (db.Size == 0) db.InsertRecord(0);
            db.SetValue(alias, db.Offset, key);
            f.App.RaiseFormData(f, BoEventTypes.et_FORM_DATA_ADD, false, ObjectKey(f));
        }

        // ---- closing ----

        /// <summary>Closes a form: by the user (or the add-on's Form.Close) FORM_CLOSE first (which the add-on may cancel); then FORM_UNLOAD before and, the form gone, after.</summary>
        internal static bool CloseForm(Application app, Form f, bool byUser)
        {
            if (f.Closed) return true;
            if (byUser && !app.RaiseItem(f, new ItemEvent { EventType = BoEventTypes.et_FORM_CLOSE, BeforeAction = true })) return false;
            if (byUser) app.RaiseItem(f, new ItemEvent { EventType = BoEventTypes.et_FORM_CLOSE, ActionSuccess = true });
            if (f.Closed) return true;
            // A choose-from-list closed without a choice reports no rows (before its form unloads, as with a choice).
            if (lists.TryGetValue(f, out var cfl)) { lists.Remove(f); Chosen(app, cfl, null); }
            app.RaiseItem(f, new ItemEvent { EventType = BoEventTypes.et_FORM_UNLOAD, BeforeAction = true });
            if (f.Closed) return true;
            lock (app.Forms.List) app.Forms.List.Remove(f);
            f.Closed = true;
            StandIn.Print("  form " + f.UniqueID + " (" + f.TypeEx + ") closed");
            app.RaiseItem(f, new ItemEvent { EventType = BoEventTypes.et_FORM_UNLOAD, ActionSuccess = true });
            // The active form closed: the one below it becomes active.
            bool active = f.Selected;
            f.Selected = false;
            if (active && app.Forms.List.LastOrDefault(x => x.Visible) is Form below && !below.Selected)
            {
                below.Select();
                app.RaiseItem(below, new ItemEvent { EventType = BoEventTypes.et_FORM_ACTIVATE, ActionSuccess = true });
            }
            return true;
        }

        // ---- the user's actions ----

        /// <summary>A click on an item: CLICK (DOUBLE_CLICK), then ITEM_PRESSED around what the control does.</summary>
        internal static void Press(Form f, Item it, bool twice, string col = "", int row = -1)
        {
            var app = f.App;
            if (!app.RaiseItemPair(f, twice ? BoEventTypes.et_DOUBLE_CLICK : BoEventTypes.et_CLICK, it.UniqueID, null, col, row) || f.Closed) return;
            if (it.Type == BoFormItemTypes.it_EDIT || it.Type == BoFormItemTypes.it_STATIC || it.Type == BoFormItemTypes.it_COMBO_BOX) return;
            bool after = false;
            app.RaiseItemPair(f, BoEventTypes.et_ITEM_PRESSED, it.UniqueID, () =>
            {
                switch (it.Specific)
                {
                    case Folder d: d.Choose(); break;
                    case CheckBox c: if (col == "") { c.Raw = c.Checked ? c.ValOff : c.ValOn; } break;
                    case OptionBtn o: o.Choose(); break;
                    case LinkedButton l: FollowLink(f, it, l); break;
                    case Grid g when col != "" && g.Columns.Item(col) is GridColumnObject gc && gc.Type == BoGridColumnType.gct_CheckBox:
                        int k = g.DataTable.Col(col);
                        g.DataTable.SetValue(k, row, Values.Text(g.DataTable.Data[row][k]) == gc.ValOn ? gc.ValOff : gc.ValOn);
                        break;
                    case Matrix mx when col != "" && mx.Columns.Item(col).Type == BoFormItemTypes.it_CHECK_BOX:
                        var mc = (CheckBox)mx.Columns.Item(col).Cells.Item(row).Specific;
                        mc.Checked = !mc.Checked;
                        break;
                }
                after = true;
            }, col, row);
            if (after && !f.Closed && it.Specific is Button && (it.UniqueID == "1" || it.UniqueID == "2")) FormButton(f, it.UniqueID);
        }

        /// <summary>Whether the events raised now come from the add-on's code (ItemEvent.InnerEvent).</summary>
        internal static bool Inner;

        /// <summary>The add-on's code checks a check box or selects an option button: the client clicks it, its events inner ones.</summary>
        internal static void PressByCode(Item it)
        {
            bool was = Inner;
            Inner = true;
            try { Press(it.Form, it, false); } finally { Inner = was; }
        }

        /// <summary>A click on a cell (item/column/row): on a grid column's link arrow (its LinkedObjectType) MATRIX_LINK_PRESSED
        /// around opening the object of the cell's key; else a click as on the item, with the cell (a check box cell toggles).</summary>
        internal static void PressCell(Form f, string target)
        {
            var (it, col, row) = Target(f, target);
            if (it.Specific is Grid g && g.Columns.Item(col) is GridColumnObject gc && gc.LinkedObjectType != "")
                f.App.RaiseItemPair(f, BoEventTypes.et_MATRIX_LINK_PRESSED, it.UniqueID, () => OpenObject(f.App, gc.LinkedObjectType, Values.Text(g.DataTable.GetValue(col, row))), col, row);
            else Press(f, it, false, col, row);
        }

        /// <summary>What the client does after its buttons 1 (find, add, update, OK) and 2 (cancel) were pressed.</summary>
        static void FormButton(Form f, string uid)
        {
            var app = f.App;
            if (lists.TryGetValue(f, out var cfl))
            {
                var m = (Matrix)f.Items.Item("7").Specific;
                DataTable chosen = null;
                if (uid == "1" && m.Selected.Count > 0)
                {
                    chosen = new DataTable(cfl.List.UniqueID);
                    for (int i = 0; i < m.Cols.Count; i++)
                        chosen.Cols.Add(new DataColumn(m.Cols[i].UniqueID, cfl.Kinds[i] == 'I' ? BoFieldsType.ft_Integer : cfl.Kinds[i] == 'N' ? BoFieldsType.ft_Float : cfl.Kinds[i] == 'D' ? BoFieldsType.ft_Date : BoFieldsType.ft_AlphaNumeric, 254));
                    foreach (var r in m.Selected.OrderBy(r => r)) chosen.Data.Add(chosen.Cols.Select(c => Values.Typed(m.Data[r - 1][c.Name], c.Type)).ToArray());
                }
                // The choice reaches the form the list was opened from first; then the list's form unloads.
                lists.Remove(f);
                Chosen(app, cfl, chosen);
                CloseForm(app, f, false);
                return;
            }
            if (uid == "2") { CloseForm(app, f, true); return; }
            switch (f.Mode)
            {
                case BoFormMode.fm_OK_MODE: CloseForm(app, f, true); break;
                case BoFormMode.fm_FIND_MODE: Find(f); break;
                case BoFormMode.fm_ADD_MODE:
                case BoFormMode.fm_UPDATE_MODE:
                    if (f.ObjectType == "") { if (f.Mode == BoFormMode.fm_UPDATE_MODE) f.Mode = BoFormMode.fm_OK_MODE; break; }
                    if (DocumentType(f) != null) { SaveDocument(f, false); break; }
                    var t = f.Mode == BoFormMode.fm_ADD_MODE ? BoEventTypes.et_FORM_DATA_ADD : BoEventTypes.et_FORM_DATA_UPDATE;
                    if (!app.RaiseFormData(f, t, true, ObjectKey(f))) break;
                    var udo = Udo(f);
                    bool payment = (f.ObjectType == "24" || f.ObjectType == "46") && t == BoEventTypes.et_FORM_DATA_ADD;
                    if (udo == null && !payment) StandIn.Print("  (the client's own saving of the record is not rebuilt by the stand-in)");
                    bool saved = payment ? SavePayment(f) : udo == null || SaveUdo(f, udo.Value, t == BoEventTypes.et_FORM_DATA_ADD);
                    app.RaiseFormData(f, t, false, ObjectKey(f), saved);
                    if (!saved) break;
                    if (t == BoEventTypes.et_FORM_DATA_UPDATE) f.Mode = BoFormMode.fm_OK_MODE;
                    else if (udo != null) NewRecord(f, udo.Value.Head);
                    break;
            }
        }

        /// <summary>The client's adding of a payment (forms 170, 426): the head DB data source's record through the data API
        /// (partner, dates, references, transfer account and sum), its new DocEntry and DocNum back in the data source.</summary>
        static bool SavePayment(Form f)
        {
            var ds = f.DataSources.DBDataSources.Item(0);
            string V(string a) => ds.GetValue(a, ds.Offset).Trim();
            DateTime D(string a) => DateTime.TryParseExact(V(a), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out var d) ? d : DateTime.Today;
            var p = (SAPbobsCOM.Payments)StandIn.DbCompany.GetBusinessObject(f.ObjectType == "24" ? SAPbobsCOM.BoObjectTypes.oIncomingPayments : SAPbobsCOM.BoObjectTypes.oVendorPayments);
            p.CardCode = V("CardCode"); p.DocDate = D("DocDate"); p.DueDate = D("DocDueDate"); p.TaxDate = p.DocDate;
            p.CounterReference = V("CounterRef"); p.TransferAccount = V("TrsfrAcct"); p.TransferDate = p.DocDate;
            p.TransferSum = double.TryParse(V("TrsfrSum"), NumberStyles.Float, CultureInfo.InvariantCulture, out var sum) ? sum : 0;
            if (p.Add() != 0) { f.App.StatusBar.SetText(StandIn.DbCompany.GetLastErrorDescription()); return false; }
            p.GetByKey(int.Parse(StandIn.DbCompany.GetNewObjectKey(), CultureInfo.InvariantCulture));
            ds.SetValue("DocEntry", ds.Offset, p.DocEntry.ToString(CultureInfo.InvariantCulture));
            ds.SetValue("DocNum", ds.Offset, p.DocNum.ToString(CultureInfo.InvariantCulture));
            return true;
        }

        /// <summary>The user-defined object (OUDO, UDO1) of a form: its table, its key (DocEntry for a document, else Code) and
        /// its child tables; null when the form's object is none.</summary>
        static (string Head, string Key, string[] Children)? Udo(Form f)
        {
            var o = f.ObjectType == "" ? null : StandIn.Db.Query("SELECT TableName, TYPE FROM OUDO WHERE Code = @p0", f.ObjectType);
            if (o == null || o.Rows.Count == 0) return null;
            var children = StandIn.Db.Query("SELECT TableName FROM UDO1 WHERE Code = @p0 ORDER BY SonNum", f.ObjectType).Rows.Select(r => "@" + r[0]).ToArray();
            return ("@" + o.Rows[0][0], Convert.ToInt32(o.Rows[0][1]) == (int)SAPbobsCOM.BoUDOObjType.boud_Document ? "DocEntry" : "Code", children);
        }

        /// <summary>The client's saving of a user-defined object's record: the head DB data source's current record to the
        /// object's table (added: a new DocEntry, and DocNum, numbered; a master data record keyed by its Code as typed), then
        /// each child table's rows (its bound matrices flushed first) in place of the key's old ones, numbered LineId 1, 2, ...
        /// A failure goes to the status bar, nothing written.</summary>
        static bool SaveUdo(Form f, (string Head, string Key, string[] Children) udo, bool add)
        {
            var db = StandIn.Db;
            var head = f.DataSources.DBDataSources.Item(udo.Head);
            foreach (var m in Matrices(f))
                if (m.Cols.Any(c => c.DataBind.DataBound && udo.Children.Contains(c.DataBind.TableName, StringComparer.OrdinalIgnoreCase))) m.FlushToDataSource();
            var row = head.Record(head.Offset);
            var q = "\"" + udo.Head + "\"";
            bool own = !db.InTransaction;
            if (own) db.Begin();
            try
            {
                if (add)
                {
                    foreach (var n in new[] { "DocEntry", "DocNum" })
                        if (db.ColumnExists(udo.Head, n)) head.SetValue(n, head.Offset, Convert.ToString(row[n] = db.NextNumber(udo.Head, n)));
                    if (row.TryGetValue("Object", out _)) row["Object"] = f.ObjectType;
                    if (Convert.ToString(row[udo.Key]) == "") throw new COMException("Enter a value in the field " + udo.Key, -5002);
                    if (Convert.ToInt32(db.Scalar("SELECT COUNT(*) FROM " + q + " WHERE \"" + udo.Key + "\" = @p0", row[udo.Key])) > 0)
                        throw new COMException("This entry already exists in the following tables (" + udo.Head + ") (ODBC -2035)", -2035);
                    SAPbobsCOM.BusinessObject.Insert(db, udo.Head, row);
                }
                else
                {
                    var cols = row.Keys.Where(c => !string.Equals(c, udo.Key, StringComparison.OrdinalIgnoreCase)).ToList();
                    if (db.Exec("UPDATE " + q + " SET " + string.Join(", ", cols.Select((c, i) => "\"" + c + "\" = @p" + (i + 1))) + " WHERE \"" + udo.Key + "\" = @p0",
                                new[] { row[udo.Key] }.Concat(cols.Select(c => row[c])).ToArray()) == 0)
                        throw new COMException("No matching records found (ODBC -2028)", -2028);
                }
                foreach (var child in udo.Children.Where(c => f.DataSources.DBDataSources.Cast<DBDataSource>().Any(d => string.Equals(d.TableName, c, StringComparison.OrdinalIgnoreCase))))
                {
                    var d = f.DataSources.DBDataSources.Item(child);
                    db.Exec("DELETE FROM \"" + child + "\" WHERE \"" + udo.Key + "\" = @p0", row[udo.Key]);
                    for (int i = 0; i < d.Size; i++)
                    {
                        var line = d.Record(i);
                        line[udo.Key] = row[udo.Key];
                        if (line.ContainsKey("LineId")) line["LineId"] = i + 1;
                        if (line.ContainsKey("Object")) line["Object"] = f.ObjectType;
                        SAPbobsCOM.BusinessObject.Insert(db, child, line);
                    }
                }
                if (own) db.End(true);
                return true;
            }
            catch (Exception ex) when (!(ex is OutOfMemoryException))
            {
                if (own) db.End(false);
                f.App.StatusBar.SetText(ex.Message);
                return false;
            }
        }

        /// <summary>After an add or a removal the form shows a new, empty record in add mode.</summary>
        static void NewRecord(Form f, string head)
        {
            foreach (DBDataSource d in f.DataSources.DBDataSources) d.Clear();
            f.DataSources.DBDataSources.Item(head).InsertRecord(0);
            foreach (var m in Matrices(f)) m.LoadFromDataSource();
            f.Mode = BoFormMode.fm_ADD_MODE;
        }

        /// <summary>Menu 1283 on a user-defined object's record (OK mode): the client asks, raises FORM_DATA_DELETE (the add-on may
        /// cancel it), removes the record and its child rows, and shows a new record.</summary>
        static void RemoveUdo(Form f, (string Head, string Key, string[] Children) udo)
        {
            bool yes = MessageBox(f.App, "Removing the record cannot be undone. Continue?", 1, new[] { "Yes", "No", "" }) == 1;
            f.Select();
            if (!yes) return;
            var key = f.DataSources.DBDataSources.Item(udo.Head).Record(f.DataSources.DBDataSources.Item(udo.Head).Offset)[udo.Key];
            if (!f.App.RaiseFormData(f, BoEventTypes.et_FORM_DATA_DELETE, true, ObjectKey(f))) return;
            foreach (var t in udo.Children.Concat(new[] { udo.Head })) StandIn.Db.Exec("DELETE FROM \"" + t + "\" WHERE \"" + udo.Key + "\" = @p0", key);
            f.App.RaiseFormData(f, BoEventTypes.et_FORM_DATA_DELETE, false, ObjectKey(f));
            NewRecord(f, udo.Head);
        }

        /// <summary>Find mode: the record of the key data source whose bound items' values (those filled in) all match.</summary>
        static void Find(Form f)
        {
            var db = KeySource(f, out _);
            var c = new Conditions();
            foreach (var it in f.Items.List)
                if (it.Specific is ValueControl v && v.DataBind.DataBound && string.Equals(v.DataBind.TableName, db.TableName, StringComparison.OrdinalIgnoreCase) && v.Raw != "")
                {
                    var k = c.Add(); k.Alias = v.DataBind.Alias; k.CondVal = v.Raw; k.Relationship = BoConditionRelationship.cr_AND;
                }
            db.Query(c);
            if (db.Size == 0) { db.InsertRecord(0); f.App.StatusBar.SetText("No matching records found"); return; }
            Loaded(f);
        }

        static void FollowLink(Form f, Item it, LinkedButton l)
        {
            var target = f.Items.List.FirstOrDefault(i => i.UniqueID == it.LinkTo)?.Specific;
            var key = target is EditText e ? e.Value : target is ComboBox c ? c.Value : "";
            var type = l.LinkedObject == BoLinkedObject.lf_UserDefinedObject ? l.LinkedObjectType : ((int)l.LinkedObject).ToString();
            if (key == "" || type == "-1") return;
            OpenObject(f.App, type, key);
        }

        /// <summary>The user types a value (or picks it): VALIDATE (COMBO_SELECT for a combo box) around the change, then LOST_FOCUS.</summary>
        internal static void Type(Form f, string target, string value)
        {
            var app = f.App;
            var (it, col, row) = Target(f, target);
            switch (it.Specific)
            {
                case ComboBox cb:
                    // The user picks one of its valid values: another is refused, as the client refuses it.
                    cb.ValidValues.Pick(value, BoSearchKey.psk_ByValue);
                    app.RaiseItemPair(f, BoEventTypes.et_COMBO_SELECT, it.UniqueID, () => cb.Raw = value, changed: true);
                    return;
                case ButtonCombo bc:
                    app.RaiseItemPair(f, BoEventTypes.et_COMBO_SELECT, it.UniqueID, () => bc.Raw = value, changed: true);
                    return;
                case CheckBox ck:
                    if (ck.Checked != (value == ck.ValOn || value.Equals("checked", StringComparison.OrdinalIgnoreCase) || value == "1")) Press(f, it, false);
                    return;
                case OptionBtn _: case Folder _: Press(f, it, false); return;
                case Grid g:
                    int c = g.DataTable.Col(col);
                    if (g.Cols[c].Type == BoGridColumnType.gct_CheckBox)
                    {
                        bool on = value == g.Cols[c].ValOn || value.Equals("checked", StringComparison.OrdinalIgnoreCase) || value == "1";
                        if (on != (Values.Text(g.DataTable.Data[row][c]) == g.Cols[c].ValOn)) Press(f, it, false, g.Cols[c].UniqueID, row);
                        return;
                    }
                    // A typed cell holds its new value when VALIDATE comes (a refused one keeps it); a combo's changes after COMBO_SELECT before.
                    bool combo = g.Cols[c].Type == BoGridColumnType.gct_ComboBox;
                    if (!combo) g.DataTable.SetValue(c, row, value);
                    // Typing in a cell of a form in OK mode puts it in update mode, as for any other item.
                    app.RaiseItemPair(f, combo ? BoEventTypes.et_COMBO_SELECT : BoEventTypes.et_VALIDATE, it.UniqueID, () =>
                    {
                        if (combo) g.DataTable.SetValue(c, row, value);
                        if (it.AffectsFormMode && f.Mode == BoFormMode.fm_OK_MODE) f.Mode = BoFormMode.fm_UPDATE_MODE;
                    }, g.Cols[c].UniqueID, row, true);
                    return;
                case Matrix m:
                    var spec = (ValueControl)m.Columns.Item(col).Cells.Item(row).Specific;
                    if (spec is CheckBox mk)
                    {
                        // A check box cell is clicked if the value differs.
                        if (mk.Checked != (value == mk.ValOn || value.Equals("checked", StringComparison.OrdinalIgnoreCase) || value == "1")) Press(f, it, false, col, row);
                        return;
                    }
                    spec.Raw = value;
                    app.RaiseItemPair(f, m.Columns.Item(col).Type == BoFormItemTypes.it_COMBO_BOX ? BoEventTypes.et_COMBO_SELECT : BoEventTypes.et_VALIDATE, it.UniqueID, null, col, row, true);
                    return;
                case ValueControl v:
                    var old = v.Raw;
                    // An edit takes the value as the user sees it (a number with the company's separators).
                    if (v is EditText e) e.String = value; else v.Raw = value;
                    f.ActiveItem = it.UniqueID;
                    if (app.RaiseItemPair(f, BoEventTypes.et_VALIDATE, it.UniqueID, null, changed: old != v.Raw))
                        app.RaiseItem(f, new ItemEvent { EventType = BoEventTypes.et_LOST_FOCUS, ItemUID = it.UniqueID, ActionSuccess = true });
                    return;
                default: throw new InvalidOperationException("item " + it.UniqueID + " takes no value");
            }
        }

        /// <summary>The user selects a row of a grid (row 0 the first) or matrix (row 1 the first) by its row header.</summary>
        internal static void SelectRow(Form f, string item, int row)
        {
            var it = f.Items.Item(item);
            var col = it.Specific is Grid ? "RowsHeader" : "#";
            f.App.RaiseItemPair(f, BoEventTypes.et_CLICK, it.UniqueID, () =>
            {
                if (it.Specific is Grid g) g.Select(row, false);
                else if (it.Specific is Matrix m) m.SelectRow(row, true, false);
                else throw new InvalidOperationException("item " + item + " has no rows");
            }, col, row);
            if (!f.Closed) f.App.RaiseItemPair(f, BoEventTypes.et_ITEM_PRESSED, it.UniqueID, null, col, row);
        }

        /// <summary>A right click on an item or cell, or (no target) on the form itself.</summary>
        internal static void RightClick(Form f, string target)
        {
            var (it, col, row) = target == "" ? (null, "", -1) : Target(f, target);
            var uid = it?.UniqueID ?? "";
            f.Select();
            // The after event comes when the context menu closes: after the entry chosen from it (the next `menu` line), or
            // before the next action when none is chosen.
            if (f.App.RaiseRightClick(f, new ContextMenuInfo { ItemUID = uid, ColUID = col, Row = row, BeforeAction = true }))
                StandIn.ContextMenuClosed = () => f.App.RaiseRightClick(f, new ContextMenuInfo { ItemUID = uid, ColUID = col, Row = row, ActionSuccess = true });
        }

        /// <summary>An item, or a cell of a grid or matrix written item/column/row.</summary>
        internal static (Item, string, int) Target(Form f, string target)
        {
            var p = target.Split('/');
            var it = f.Items.Item(p[0]);
            return p.Length == 3 ? (it, p[1], int.Parse(p[2], CultureInfo.InvariantCulture)) : (it, "", -1);
        }

        // ---- choose-from-lists ----

        /// <summary>The user opens an item's (or cell's) choose-from-list: CHOOSE_FROM_LIST before, then the client's list form
        /// (matrix 7, a column for each field of the object's table, a row for each record the list's conditions let through;
        /// FORM_LOAD raised as for the client's other forms). Select rows, then press 1 to choose or 2 to cancel. The list
        /// form's type: 10001 for business partners (the type the add-on's upgrade records for their list), else 9999.</summary>
        internal static void OpenChooseFromList(Form f, Item it, string cflUid, string col, int row)
        {
            var app = f.App;
            var list = f.ChooseFromLists.Item(cflUid);
            if (!app.RaiseItem(f, new ItemEvent { EventType = BoEventTypes.et_CHOOSE_FROM_LIST, ItemUID = it.UniqueID, ColUID = col, Row = row, BeforeAction = true, ChooseFromListUID = cflUid })) return;
            var table = StandIn.TableOf(list.ObjectType) ?? throw new InvalidOperationException("the stand-in knows no table of object " + list.ObjectType);
            var args = new List<object>();
            var where = list.Current.Where(args);
            var t = StandIn.Db.Query("SELECT * FROM \"" + table + "\"" + (where == "" ? "" : " WHERE " + where), args.ToArray());
            var lf = FormXml.Create(app, null, null, list.ObjectType == "2" ? "10001" : "9999", null, true);
            lf.Title = "List of " + table;
            ((Button)lf.Items.Add("1", BoFormItemTypes.it_BUTTON).Specific).Caption = "Choose";
            ((Button)lf.Items.Add("2", BoFormItemTypes.it_BUTTON).Specific).Caption = "Cancel";
            var m = (Matrix)lf.Items.Add("7", BoFormItemTypes.it_MATRIX).Specific;
            foreach (var n in t.Names) m.Columns.Add(n, BoFormItemTypes.it_EDIT).Editable = false;
            foreach (var r in t.Rows) m.Data.Add(t.Names.Select((n, i) => (n, v: Values.Text(SAPbobsCOM.Db.Typed(r[i], t.Kinds[i])))).ToDictionary(x => x.n, x => x.v));
            lists[lf] = new Cfl { Source = f, Item = it.UniqueID, Col = col, Row = row, List = list, Kinds = t.Kinds };
            StandIn.Print("  form " + lf.UniqueID + " (" + lf.TypeEx + ") opened: choose-from-list " + cflUid + " of " + table + ", " + t.Rows.Count + " rows");
            if (!app.RaiseItem(lf, new ItemEvent { EventType = BoEventTypes.et_FORM_LOAD, BeforeAction = true })) { lists.Remove(lf); CloseForm(app, lf, false); return; }
            lf.Visible = true;
            lf.Select();
            app.RaiseItem(lf, new ItemEvent { EventType = BoEventTypes.et_FORM_LOAD, ActionSuccess = true });
            app.RaiseItem(lf, new ItemEvent { EventType = BoEventTypes.et_FORM_ACTIVATE, ActionSuccess = true });
        }

        static void Chosen(Application app, Cfl c, DataTable chosen)
        {
            if (c.Source.Closed) return;
            c.Source.Select();
            app.RaiseItem(c.Source, new ItemEvent { EventType = BoEventTypes.et_CHOOSE_FROM_LIST, ItemUID = c.Item, ColUID = c.Col, Row = c.Row, ActionSuccess = true, ChooseFromListUID = c.List.UniqueID, SelectedObjects = chosen });
        }

        internal static void Choose(Form f, string target)
        {
            var (it, col, row) = Target(f, target);
            string uid = it.Specific is EditText e ? e.ChooseFromListUID
                : it.Specific is Matrix m ? m.Columns.Item(col).ChooseFromListUID
                : it.Specific is Grid g ? ((EditTextColumn)g.Columns.Item(col)).ChooseFromListUID : "";
            if (string.IsNullOrEmpty(uid)) throw new InvalidOperationException("item " + target + " has no choose-from-list");
            OpenChooseFromList(f, it, uid, col, row);
        }

        // ---- menus and message boxes ----

        /// <summary>A menu: MenuEvent before, the client's action (its form, or its command on the active form), MenuEvent after.</summary>
        internal static void Menu(Application app, string uid, bool byCode)
        {
            var m = app.Menus.Exists(uid) ? app.Menus.Item(uid) : throw new COMException("Menu - Not found (" + uid + ")", -7030);
            var active = app.Forms.ActiveForm;
            if (!m.Enabled || active != null && active.DisabledMenus.Contains(uid)) { StandIn.Print("  menu " + uid + " is disabled"); return; }
            if (!app.RaiseMenu(uid, true)) return;
            if (m.OpensForm != "") OpenHostForm(app, m.OpensForm);
            else if (active != null && uid == "1281")
            {
                foreach (DBDataSource d in active.DataSources.DBDataSources) d.Blank();
                foreach (var mx in Matrices(active)) mx.Clear();
                active.Mode = BoFormMode.fm_FIND_MODE;
            }
            else if (active != null && uid == "1282") active.Mode = BoFormMode.fm_ADD_MODE;
            else if (active != null && uid == "5907" && active.Mode == BoFormMode.fm_ADD_MODE && DocumentType(active) != null) SaveDocument(active, true);
            else if (active != null && uid == "1304" && active.Mode == BoFormMode.fm_OK_MODE && active.DataSources.DBDataSources.Count > 0) Reload(active);
            // Deleting a row changes the record shown.
            else if (active != null && uid == "1293" && active.Mode == BoFormMode.fm_OK_MODE) active.Mode = BoFormMode.fm_UPDATE_MODE;
            else if (active != null && uid == "1283" && active.Mode == BoFormMode.fm_OK_MODE && Udo(active) is var udo && udo != null) RemoveUdo(active, udo.Value);
            app.RaiseMenu(uid, false);
        }

        /// <summary>The client's message box: a form of type 0 (FORM_LOAD raised, so the add-on may turn it into its own dialog).
        /// The answer: one the script gave (`answer`), else the default button. A box the add-on turned into a dialog stays open,
        /// the script acting on it, until it is closed.</summary>
        internal static int MessageBox(Application app, string text, int defaultBtn, string[] captions)
        {
            var buttons = string.Join(", ", captions.Select((c, i) => (i + 1) + " " + c).Where((c, i) => !string.IsNullOrEmpty(captions[i])));
            StandIn.Print("  MessageBox \"" + text + "\" [" + buttons + "]");
            var f = FormXml.Create(app, null, null, "0", null, true);
            for (int i = 0; i < 3; i++)
                if (!string.IsNullOrEmpty(captions[i])) ((Button)f.Items.Add((i + 1).ToString(), BoFormItemTypes.it_BUTTON).Specific).Caption = captions[i];
            ((StaticText)f.Items.Add("7", BoFormItemTypes.it_STATIC).Specific).Caption = text;
            int before = f.Items.Count;
            f.Visible = true;
            f.Select();
            app.RaiseItem(f, new ItemEvent { EventType = BoEventTypes.et_FORM_LOAD, BeforeAction = true });
            app.RaiseItem(f, new ItemEvent { EventType = BoEventTypes.et_FORM_LOAD, ActionSuccess = true });
            if (!f.Closed && f.Items.Count != before)
            {
                StandIn.RunWhile(() => !f.Closed);
                if (!f.Closed) CloseForm(app, f, false);
                return defaultBtn;
            }
            var answer = StandIn.TakeAnswer();
            int n = answer ?? defaultBtn;
            StandIn.Print("  answered " + n + (answer == null ? " (the default)" : ""));
            CloseForm(app, f, false);
            return n;
        }

        // ---- dump ----

        internal static void Dump(Form f)
        {
            StandIn.Print("  form " + f.UniqueID + " (" + f.TypeEx + ") \"" + f.Title + "\" mode " + f.Mode + " pane " + f.PaneLevel);
            foreach (var it in f.Items.List)
            {
                var flags = (it.Shown ? "" : " hidden") + (it.Enabled ? "" : " disabled");
                StandIn.Print("    " + it.UniqueID + " " + it.Type.ToString().Substring(3).ToLowerInvariant() + flags + ": " + Controls.Show(it.Specific));
                if (it.Specific is Grid g && g.DataTable != null)
                {
                    StandIn.Print("      | " + string.Join(" | ", g.DataTable.Cols.Select(c => c.Name)));
                    for (int r = 0; r < g.DataTable.Data.Count; r++)
                        StandIn.Print("      " + r + (g.Selected.Contains(r) ? "*" : "") + " " + string.Join(" | ", g.DataTable.Data[r].Select(Values.Text)));
                }
                if (it.Specific is Matrix m)
                {
                    StandIn.Print("      | " + string.Join(" | ", m.Cols.Select(c => c.UniqueID)));
                    for (int r = 0; r < m.Data.Count; r++)
                        StandIn.Print("      " + (r + 1) + (m.Selected.Contains(r + 1) ? "*" : "") + " " + string.Join(" | ", m.Cols.Select(c => m.Data[r][c.UniqueID])));
                }
            }
        }
    }
}
