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
    internal static class Host
    {
        /// <summary>The choose-from-list a client list form was opened for.</summary>
        internal sealed class Cfl { public Form Source; public string Item, Col; public int Row; public ChooseFromList List; public char[] Kinds; }

        static readonly Dictionary<Form, Cfl> lists = new Dictionary<Form, Cfl>();

        // ---- the client's own forms ----

        /// <summary>Opens the client's form of that type (FORM_LOAD before, when the add-on may extend it, and after).</summary>
        internal static Form OpenHostForm(Application app, string formType)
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

        // ---- closing ----

        /// <summary>Closes a form: by the user FORM_CLOSE first (which the add-on may cancel); then FORM_UNLOAD before and, the form gone, after.</summary>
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
                    case CheckBox c: if (col == "") { c.Checked = !c.Checked; } break;
                    case OptionBtn o: o.Selected = true; break;
                    case LinkedButton l: FollowLink(f, it, l); break;
                }
                after = true;
            }, col, row);
            if (after && !f.Closed && it.Specific is Button && (it.UniqueID == "1" || it.UniqueID == "2")) FormButton(f, it.UniqueID);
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
                    var t = f.Mode == BoFormMode.fm_ADD_MODE ? BoEventTypes.et_FORM_DATA_ADD : BoEventTypes.et_FORM_DATA_UPDATE;
                    if (!app.RaiseFormData(f, t, true, ObjectKey(f))) break;
                    StandIn.Print("  (the client's own saving of the record is not rebuilt by the stand-in)");
                    app.RaiseFormData(f, t, false, ObjectKey(f));
                    if (t == BoEventTypes.et_FORM_DATA_UPDATE) f.Mode = BoFormMode.fm_OK_MODE;
                    break;
            }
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
                    bool combo = g.Cols[c].Type == BoGridColumnType.gct_ComboBox;
                    app.RaiseItemPair(f, combo ? BoEventTypes.et_COMBO_SELECT : BoEventTypes.et_VALIDATE, it.UniqueID, () => g.DataTable.SetValue(c, row, value), g.Cols[c].UniqueID, row, true);
                    return;
                case Matrix m:
                    var spec = (ValueControl)m.Columns.Item(col).Cells.Item(row).Specific;
                    if (m.Columns.Item(col).Type == BoFormItemTypes.it_CHECK_BOX)
                    {
                        // A check box cell is clicked if the value differs.
                        if (spec.Raw != value && app.RaiseItemPair(f, BoEventTypes.et_CLICK, it.UniqueID, null, col, row))
                            app.RaiseItemPair(f, BoEventTypes.et_ITEM_PRESSED, it.UniqueID, () => spec.Raw = value, col, row, true);
                        return;
                    }
                    spec.Raw = value;
                    app.RaiseItemPair(f, m.Columns.Item(col).Type == BoFormItemTypes.it_COMBO_BOX ? BoEventTypes.et_COMBO_SELECT : BoEventTypes.et_VALIDATE, it.UniqueID, null, col, row, true);
                    return;
                case ValueControl v:
                    var old = v.Raw;
                    v.Raw = value;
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
            contextMenu.Clear();
            if (!f.App.RaiseRightClick(f, new ContextMenuInfo { ItemUID = uid, ColUID = col, Row = row, BeforeAction = true })) return;
            // The menu shown is what 1280 holds now: the add-on may take its entries away in the after notification.
            contextMenu.UnionWith(f.App.Menus.Item("1280").SubMenus.All().Select(m => m.UID));
            f.App.RaiseRightClick(f, new ContextMenuInfo { ItemUID = uid, ColUID = col, Row = row, ActionSuccess = true });
        }

        /// <summary>The entries of the context menu the last right click showed (until one is clicked).</summary>
        static readonly HashSet<string> contextMenu = new HashSet<string>();

        /// <summary>An item, or a cell of a grid or matrix written item/column/row.</summary>
        static (Item, string, int) Target(Form f, string target)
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
            bool shown = !byCode && contextMenu.Contains(uid);
            contextMenu.Clear();
            if (!app.Menus.Exists(uid) && !shown) throw new COMException("Menu - Not found (" + uid + ")", -7030);
            var m = app.Menus.Exists(uid) ? app.Menus.Item(uid) : new MenuItem(uid, "", BoMenuType.mt_STRING);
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
