// Stand-in for the ERP client's UI API (SAPbouiCOM): the client's own saving of its marketing document forms (the forms
// whose object is a document of the data API stand-in: invoices and credit notes 133, 141, 179, 181) and their drafts,
// through the data API as the client does:
// - button 1 adds the document (add mode: FORM_DATA_ADD) or updates it (update mode: FORM_DATA_UPDATE): the fields the
//   form gives (its header data source, the line data sources its visible matrices write back into) go to the data
//   API's document, which the ERP's transaction notification may refuse (status bar, after event unsuccessful); an added
//   document leaves a new empty one in add mode;
// - menu 5907 (save as draft, add mode) saves the form as a draft of its document (object 112): a new draft is added
//   (FORM_DATA_ADD), the draft shown is updated (FORM_DATA_UPDATE); the events carry object type 112;
// - a draft (object 112: a link, a linked button) opens in the form of its document type, in add mode, with status
//   (item 81) Bozza already at FORM_LOAD, its rows read from ODRF and its line tables (FORM_DATA_LOAD, object type 112);
//   button 1 adds the document from it (FORM_DATA_ADD with the document's type and key) and the draft goes;
// - menu 1304 (refresh) reads the record shown again (FORM_DATA_LOAD).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using SAPbobsCOM_Types = SAPbobsCOM.BoObjectTypes;

namespace SAPbouiCOM
{
    internal static partial class Host
    {
        /// <summary>The forms showing a draft: its key and its document type.</summary>
        static readonly Dictionary<Form, (string Key, string Type)> drafts = new Dictionary<Form, (string, string)>();

        /// <summary>The document type of a form whose object is a marketing document (or the draft of one), else null.</summary>
        static string DocumentType(Form f)
        {
            if (drafts.TryGetValue(f, out var d)) return d.Type;
            return int.TryParse(f.ObjectType, out var n) && n != (int)SAPbobsCOM_Types.oDrafts && SAPbobsCOM.Documents.TableOf((SAPbobsCOM_Types)n) != null ? f.ObjectType : null;
        }

        static string BaseOf(string type) => SAPbobsCOM.Documents.TableOf((SAPbobsCOM_Types)int.Parse(type));

        /// <summary>The document status combo of the client's document forms (6: draft).</summary>
        static void Status(Form f, string value)
        {
            if (f.Items.List.FirstOrDefault(i => i.UniqueID == "81")?.Specific is ComboBox c) c.Raw = value;
        }

        static Form OpenDraft(Application app, string key)
        {
            var t = StandIn.Db.Query("SELECT ObjType FROM ODRF WHERE DocEntry = @p0", key);
            if (t.Rows.Count == 0) { app.StatusBar.SetText("No matching records found"); return null; }
            var type = Convert.ToString(t.Rows[0][0]);
            var formType = StandIn.HostFormOf(type) ?? throw new COMException("The stand-in defines no form for object " + type, -7050);
            var f = OpenHostForm(app, formType, g => { drafts[g] = (key, type); g.ObjectType = "112"; Status(g, "6"); });
            if (f != null) LoadDraft(f);
            return f;
        }

        static void LoadDraft(Form f)
        {
            var d = drafts[f];
            var b = BaseOf(d.Type);
            foreach (DBDataSource s in f.DataSources.DBDataSources)
            {
                var table = s.TableName.Equals("O" + b, StringComparison.OrdinalIgnoreCase) ? "ODRF"
                    : s.TableName.StartsWith(b, StringComparison.OrdinalIgnoreCase) ? "DRF" + s.TableName.Substring(b.Length) : null;
                if (table == null) continue;
                var c = new Conditions();
                var k = c.Add(); k.Alias = "DocEntry"; k.CondVal = d.Key;
                s.QueryFrom(table, c);
                if (s.Size == 0) s.InsertRecord(0);
            }
            foreach (var m in Matrices(f)) m.LoadFromDataSource();
            f.App.RaiseFormData(f, BoEventTypes.et_FORM_DATA_LOAD, true, ObjectKey(f));
            f.App.RaiseFormData(f, BoEventTypes.et_FORM_DATA_LOAD, false, ObjectKey(f));
        }

        /// <summary>Button 1 (asDraft false) or menu 5907 (asDraft true) on a document form.</summary>
        static void SaveDocument(Form f, bool asDraft)
        {
            var app = f.App;
            var type = DocumentType(f);
            var draft = drafts.TryGetValue(f, out var d) ? d.Key : null;
            var head = f.DataSources.DBDataSources.Item(0);
            bool update = asDraft ? draft != null : f.Mode == BoFormMode.fm_UPDATE_MODE;
            var evt = update ? BoEventTypes.et_FORM_DATA_UPDATE : BoEventTypes.et_FORM_DATA_ADD;
            f.ObjectType = asDraft ? "112" : type;
            try
            {
                if (!app.RaiseFormData(f, evt, true, ObjectKey(f))) return;
                string key;
                try { key = Write(f, type, asDraft, update ? (asDraft ? draft : head.GetValue("DocEntry", head.Offset)) : null, asDraft ? null : draft); }
                catch (COMException ex)
                {
                    app.StatusBar.SetText(ex.Message);
                    app.RaiseFormData(f, evt, false, ObjectKey(f), false);
                    return;
                }
                head.SetValue("DocEntry", head.Offset, key);
                app.RaiseFormData(f, evt, false, ObjectKey(f));
                if (update) { if (!asDraft) f.Mode = BoFormMode.fm_OK_MODE; return; }
                // Added: a new, empty document (the draft shown became a document, or a new draft was saved).
                drafts.Remove(f);
                Status(f, "1");
                foreach (DBDataSource s in f.DataSources.DBDataSources) { s.Clear(); s.InsertRecord(0); }
                foreach (var m in Matrices(f)) { m.Clear(); m.AddRow(); }
                f.Mode = BoFormMode.fm_ADD_MODE;
            }
            finally { f.ObjectType = drafts.ContainsKey(f) ? "112" : type; }
        }

        /// <summary>Writes the form's document (or draft) through the data API: existing, the one of that key; fromDraft, the
        /// draft the new document is made from, which goes. The key written; a refusal throws its message.</summary>
        static string Write(Form f, string type, bool asDraft, string existing, string fromDraft)
        {
            var company = StandIn.DbCompany;
            var b = BaseOf(type);
            var doc = (SAPbobsCOM.Documents)company.GetBusinessObject(asDraft ? SAPbobsCOM_Types.oDrafts : (SAPbobsCOM_Types)int.Parse(type));
            var head = f.DataSources.DBDataSources.Item(0);
            foreach (var m in Matrices(f))
                if (m.Item.Visible && m.Cols.Any(c => c.DataBind.DataBound && c.DataBind.TableName != "" && !c.DataBind.TableName.Equals(head.TableName, StringComparison.OrdinalIgnoreCase)))
                    m.FlushToDataSource();
            void Fail() => throw new COMException(company.GetLastErrorDescription(), company.GetLastErrorCode());
            if (existing != null && !doc.GetByKey(int.Parse(existing))) Fail();
            Given(doc.row, head.Record(head.Offset));
            if (asDraft) doc.DocObjectCodeEx = type;
            foreach (DBDataSource s in f.DataSources.DBDataSources)
            {
                if (s == head || !s.TableName.StartsWith(b, StringComparison.OrdinalIgnoreCase)) continue;
                var lines = doc.Children.FirstOrDefault(c => c.Table.Equals((asDraft ? "DRF" : b) + s.TableName.Substring(b.Length), StringComparison.OrdinalIgnoreCase));
                if (lines == null) continue;
                lines.rows = Enumerable.Range(0, s.Size).Where(i => !s.IsNew(i)).Select(i => Given(new SAPbobsCOM.Row(), s.Record(i))).ToList();
                if (lines.rows.Count == 0) lines.rows.Add(new SAPbobsCOM.Row());
            }
            bool own = !company.InTransaction;
            if (own) company.StartTransaction();
            try
            {
                if ((existing != null ? doc.Update() : doc.Add()) != 0) Fail();
                var key = existing ?? company.GetNewObjectKey();
                if (fromDraft != null)
                {
                    var old = (SAPbobsCOM.Documents)company.GetBusinessObject(SAPbobsCOM_Types.oDrafts);
                    if (!old.GetByKey(int.Parse(fromDraft)) || old.Remove() != 0) Fail();
                }
                if (own) company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_Commit);
                return key;
            }
            catch
            {
                if (own && company.InTransaction) company.EndTransaction(SAPbobsCOM.BoWfTransOpt.wf_RollBack);
                throw;
            }
        }

        static readonly string[] Numbered = { "DocEntry", "DocNum", "LineNum", "ObjType" };

        /// <summary>The fields a record of the form gives (filled in: no empty text, zero or empty date), keys and numbering
        /// left to the data API.</summary>
        static SAPbobsCOM.Row Given(SAPbobsCOM.Row into, SAPbobsCOM.Row from)
        {
            foreach (var kv in from)
                if (kv.Value != null && !(kv.Value is string s && s == "") && !(kv.Value is int i && i == 0) && !(kv.Value is double x && x == 0)
                    && !Numbered.Contains(kv.Key, StringComparer.OrdinalIgnoreCase))
                    into[kv.Key] = kv.Value;
            return into;
        }

        /// <summary>Menu 1304 on a record shown (OK mode): read again.</summary>
        static void Reload(Form f)
        {
            var head = KeySource(f, out var alias);
            if (head.Size == 0) return;
            var c = new Conditions();
            var k = c.Add(); k.Alias = alias; k.CondVal = head.GetValue(alias, head.Offset);
            head.Query(c);
            if (head.Size == 0) head.InsertRecord(0);
            else Loaded(f);
        }
    }
}
