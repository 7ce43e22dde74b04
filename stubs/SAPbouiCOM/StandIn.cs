// Stand-in for the ERP client's UI API (SAPbouiCOM): its settings, its output, and the session script that plays the user.
// SAPBOUICOM_SCRIPT  a session script (a text file, one action a line) the client runs once the add-on has connected and
//                    its message loop runs; unset, the client waits like the real one.
// SAPBOUICOM_CLIENT  "browser" makes the client report the browser access client (files go to SendFileToBrowser).
// What happens (each action, the events that reached the add-on's handlers, status bar texts, message boxes, forms
// opened and closed) is printed to StandIn.Output (standard output). The company database is the data API stand-in's
// (SAPbobsCOM.StandIn.CompanyDB).
//
// Session script, one action a line (# starts a comment); <form> is a form's unique ID, a form type (its newest open
// form) or @last (the form opened last); <item> is an item's unique ID, or item/column/row for a grid or matrix cell:
//   menu <MenuUID>            click a menu (after rclick: an entry of the context menu)
//   form <FormType>           open the client's own form (stubs/SAPbouiCOM/forms/<FormType>.xml), raising FORM_LOAD
//   set <form> <item> <value> type a value (rest of the line; a combo box's value, one of its valid values; Y/N for a check box)
//   press <form> <item>       click an item (a button, folder, option button, check box, linked button) or a cell
//                             (a grid's or matrix's check box cell toggles, a grid link column's arrow opens the object)
//   select <form> <item> <row>  select a row of a grid (0 the first) or matrix (1 the first)
//   choose <form> <item>      open the item's choose-from-list (then select @last 7 <row>, press @last 1)
//   rclick <form> [<item>]    right-click an item (or cell), or the form itself (the after event: when its menu closes)
//   answer <button>           the button (1, 2, 3) the next message box is answered with
//   file [<path>]             the file the next file dialog (open or save) is answered with; none: cancelled
//   dump <form>               print every item's value and the rows of grids and matrices
//   wait <milliseconds>       the user waits (what the add-on does meanwhile on its own timers' threads goes on)
//   close <form>              close a form as the user does
//   added <form> <key>        the client has added the record of its own form (its saving not rebuilt; the record seeded
//                             as it writes it) under that key: FORM_DATA_ADD after
//   shutdown                  the client shuts down (AppEvent aet_ShutDown)
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace SAPbouiCOM
{
    public static class StandIn
    {
        public static string ScriptPath = Environment.GetEnvironmentVariable("SAPBOUICOM_SCRIPT") ?? "";
        public static BoClientType ClientType =
            string.Equals(Environment.GetEnvironmentVariable("SAPBOUICOM_CLIENT"), "browser", StringComparison.OrdinalIgnoreCase) ? BoClientType.ct_Browser : BoClientType.ct_Desktop;
        public static TextWriter Output = Console.Out;

        /// <summary>The client the add-on connected to (one a process, as the real client).</summary>
        public static Application Application { get; private set; }

        internal static Form LastForm;
        internal static bool UserInput;
        static readonly Queue<string> lines = new Queue<string>();
        static int? answer;
        static bool fromLoop, stopped;

        internal static void Print(string s) { Output.WriteLine(s); Output.Flush(); }

        internal static void Connected()
        {
            if (Application != null) return;
            Application = new Application();
            if (ScriptPath == "") return;
            // The script runs on the add-on's message loop (its Main runs System.Windows.Forms.Application.Run after connecting).
            var timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                timer.Stop(); timer.Dispose();
                fromLoop = true;
                RunScript(ScriptPath);
                if (!stopped) Print("(end of the session script; the client keeps running)");
            };
            timer.Start();
        }

        /// <summary>Plays a session script file.</summary>
        public static void RunScript(string path) => Run(File.ReadAllLines(path));

        /// <summary>Plays session script lines now, each action in turn.</summary>
        public static void Run(IEnumerable<string> script)
        {
            if (Application == null) throw new InvalidOperationException("the add-on has not connected to the client");
            stopped = false;
            foreach (var l in script) lines.Enqueue(l);
            RunWhile(() => true);
            CloseContextMenu();
        }

        /// <summary>
        /// The user answers the next file dialog the add-on shows on the client's desktop (a WinForms open or save dialog, on
        /// whichever thread): the path typed in its file name box and Open/Save pressed, or Cancel when the path is empty.
        /// </summary>
        static void AnswerFileDialog(string path)
        {
            System.Threading.Timer timer = null;
            timer = new System.Threading.Timer(_ =>
            {
                var dialog = System.Windows.Forms.Application.OpenForms.Cast<System.Windows.Forms.Form>()
                    .FirstOrDefault(f => f.GetType().DeclaringType == typeof(System.Windows.Forms.CommonDialog) && f.Visible);
                if (dialog == null) return;
                timer.Dispose();
                dialog.BeginInvoke((Action)(() =>
                {
                    var controls = Controls(dialog).ToList();
                    var name = controls.OfType<System.Windows.Forms.ComboBox>().First(c => c.GetType() == typeof(System.Windows.Forms.ComboBox) && c.DropDownStyle != System.Windows.Forms.ComboBoxStyle.DropDownList);
                    name.Text = path;
                    Print("  file dialog \"" + dialog.Text + "\" answered " + (path == "" ? "Cancel" : path));
                    controls.OfType<System.Windows.Forms.Button>().First(b => path == "" ? b.Text == "Cancel" : b.Text == "Save" || b.Text == "Open").PerformClick();
                }));
            }, null, 100, 100);
        }

        static IEnumerable<System.Windows.Forms.Control> Controls(System.Windows.Forms.Control c)
        {
            foreach (System.Windows.Forms.Control x in c.Controls)
            {
                yield return x;
                foreach (var y in Controls(x)) yield return y;
            }
        }

        /// <summary>The after event of the last right click, raised when its context menu closes.</summary>
        internal static Action ContextMenuClosed;

        static void CloseContextMenu()
        {
            var closed = ContextMenuClosed;
            ContextMenuClosed = null;
            closed?.Invoke();
        }

        /// <summary>Runs script lines while the condition holds (a modal dialog runs them until it closes).</summary>
        internal static void RunWhile(Func<bool> go)
        {
            while (!stopped && lines.Count > 0 && go()) Step(lines.Dequeue());
        }

        /// <summary>The answer the script gave for this message box: one given before, or an `answer` line right after.</summary>
        internal static int? TakeAnswer()
        {
            if (answer == null && lines.Count > 0 && lines.Peek().Trim().StartsWith("answer ", StringComparison.OrdinalIgnoreCase)) Step(lines.Dequeue());
            var a = answer;
            answer = null;
            return a;
        }

        static void Step(string line)
        {
            line = line.Trim();
            if (line == "" || line.StartsWith("#")) return;
            Print("> " + line);
            var p = line.Split(new[] { ' ', '\t' }, 4, StringSplitOptions.RemoveEmptyEntries);
            var app = Application;
            string Arg(int i) => i < p.Length ? p[i] : throw new InvalidOperationException("missing argument " + i);
            try
            {
                // An answer given for the entry's message box keeps the context menu open for the entry.
                if (!p[0].Equals("menu", StringComparison.OrdinalIgnoreCase) && !p[0].Equals("answer", StringComparison.OrdinalIgnoreCase)) CloseContextMenu();
                switch (p[0].ToLowerInvariant())
                {
                    case "menu":
                        try { Host.Menu(app, Arg(1), false); }
                        finally { CloseContextMenu(); }
                        break;
                    case "form": Host.OpenHostForm(app, Arg(1)); break;
                    case "set":
                        UserInput = true;
                        try { Host.Type(app.Forms.Find(Arg(1)), Arg(2), p.Length > 3 ? p[3] : ""); }
                        finally { UserInput = false; }
                        break;
                    case "press":
                        var f = app.Forms.Find(Arg(1));
                        if (Arg(2).Contains("/")) Host.PressCell(f, Arg(2));
                        else if (!f.Items.Item(Arg(2)).Enabled) Print("  item " + Arg(2) + " is disabled");
                        else Host.Press(f, f.Items.Item(Arg(2)), false);
                        break;
                    case "select": Host.SelectRow(app.Forms.Find(Arg(1)), Arg(2), int.Parse(Arg(3), CultureInfo.InvariantCulture)); break;
                    case "choose": Host.Choose(app.Forms.Find(Arg(1)), Arg(2)); break;
                    case "rclick": Host.RightClick(app.Forms.Find(Arg(1)), p.Length > 2 ? p[2] : ""); break;
                    case "answer": answer = int.Parse(Arg(1), CultureInfo.InvariantCulture); break;
                    case "file": AnswerFileDialog(line.Substring(4).Trim()); break;
                    case "dump": Host.Dump(app.Forms.Find(Arg(1))); break;
                    case "wait": System.Threading.Thread.Sleep(int.Parse(Arg(1), CultureInfo.InvariantCulture)); break;
                    case "close": Host.CloseForm(app, app.Forms.Find(Arg(1)), true); break;
                    case "added": Host.Added(app.Forms.Find(Arg(1)), Arg(2)); break;
                    case "company":
                        if (p.Length > 1) SAPbobsCOM.StandIn.CompanyDB = Arg(1);
                        app.RaiseApp(BoAppEventTypes.aet_CompanyChanged);
                        break;
                    case "language": app.RaiseApp(BoAppEventTypes.aet_LanguageChanged); break;
                    case "shutdown":
                        stopped = true;
                        lines.Clear();
                        app.RaiseApp(BoAppEventTypes.aet_ShutDown);
                        if (fromLoop) System.Windows.Forms.Application.Exit();
                        break;
                    default: Print("  error: unknown action " + p[0]); break;
                }
            }
            catch (Exception ex) when (!(ex is OutOfMemoryException))
            {
                Print("  error: " + ex.Message);
            }
        }

        // ---- the company database and the client's own forms ----

        static SAPbobsCOM.Company company;

        /// <summary>The client's connection to the company database (the data API stand-in's current company).</summary>
        internal static SAPbobsCOM.Company DbCompany
        {
            get
            {
                if (company == null || !company.Connected || company.CompanyDB != SAPbobsCOM.StandIn.CompanyDB)
                {
                    company = new SAPbobsCOM.Company { CompanyDB = SAPbobsCOM.StandIn.CompanyDB, UserName = SAPbobsCOM.StandIn.UserName };
                    company.Connect();
                }
                return company;
            }
        }

        internal static SAPbobsCOM.Db Db => DbCompany.Db;

        /// <summary>A file of stubs/SAPbouiCOM/forms (embedded), or Nothing.</summary>
        internal static string Resource(string name)
        {
            using (var s = typeof(StandIn).Assembly.GetManifestResourceStream("SAPbouiCOM.forms." + name))
            {
                if (s == null) return null;
                using (var r = new StreamReader(s)) return r.ReadToEnd();
            }
        }

        static Dictionary<string, string> formsOfObjects;

        /// <summary>The client's form (type) of a business object type, from the ObjectType of the forms in stubs/SAPbouiCOM/forms.</summary>
        internal static string HostFormOf(string objectType)
        {
            if (formsOfObjects == null)
            {
                formsOfObjects = new Dictionary<string, string>();
                foreach (var n in typeof(StandIn).Assembly.GetManifestResourceNames().Where(n => n.StartsWith("SAPbouiCOM.forms.") && !n.EndsWith("menus.xml")))
                {
                    var type = n.Substring("SAPbouiCOM.forms.".Length).Replace(".xml", "");
                    var ot = (string)XDocument.Parse(Resource(type + ".xml")).Root.Descendants("form").First().Attribute("ObjectType");
                    if (!string.IsNullOrEmpty(ot) && !formsOfObjects.ContainsKey(ot)) formsOfObjects[ot] = type;
                }
            }
            return formsOfObjects.TryGetValue(objectType ?? "", out var t) ? t : null;
        }

        static readonly Dictionary<string, string> masterTables = new Dictionary<string, string>
        {
            ["1"] = "OACT", ["2"] = "OCRD", ["5"] = "OVTG", ["10"] = "OCRG", ["12"] = "OUSR", ["28"] = "OBTF", ["30"] = "OJDT",
            ["37"] = "OCRN", ["40"] = "OCTG", ["63"] = "OPRJ", ["130"] = "OBPL", ["231"] = "DSC1",
        };

        /// <summary>The table of a business object type: the client's own objects, documents, or a user-defined object (OUDO).</summary>
        internal static string TableOf(string objectType)
        {
            if (masterTables.TryGetValue(objectType, out var t)) return t;
            if (int.TryParse(objectType, out var n) && SAPbobsCOM.Documents.TableOf((SAPbobsCOM.BoObjectTypes)n) is string b) return "O" + b;
            var udo = Db.Query("SELECT TableName FROM OUDO WHERE Code = @p0", objectType);
            return udo.Rows.Count == 0 ? null : "@" + Convert.ToString(udo.Rows[0][0]);
        }
    }
}
