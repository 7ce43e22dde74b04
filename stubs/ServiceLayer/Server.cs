// Stand-in for the ERP's Service Layer (its HTTP/OData server), which can't be had here: an HttpListener on 127.0.0.1
// serving, under /b1s/v1/ (BaseUrl), what the add-on's Service Layer client calls: Login (a user of the company's OUSR
// and its password; a B1SESSION cookie), Logout, CompanyService_GetCompanyInfo (OADM) and OData reads of user-defined
// objects (GET <object code>?$select=..&$filter=..) on their tables, over the data API stand-in's company databases, one
// per CompanyDB (in memory in the same process, or the files of SAPBOBSCOM_DATA). A session left unused for longer than
// SessionTimeout expires, and requests on it get 401. Errors: {"error": {"code": n, "message": {"lang", "value"}}}.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using SAPbobsCOM;

namespace ServiceLayer
{
    public sealed class Server : IDisposable
    {
        const string Root = "/b1s/v1/";
        readonly HttpListener listener = new HttpListener();
        readonly Dictionary<string, Session> sessions = new Dictionary<string, Session>();

        sealed class Session { public string CompanyDB; public DateTime LastUsed; }

        public int Port { get; }
        public string BaseUrl => "http://127.0.0.1:" + Port + Root.TrimEnd('/');

        /// <summary>How long a session may stay unused (the host's default: 30 minutes).</summary>
        public TimeSpan SessionTimeout { get; set; } = TimeSpan.FromMinutes(30);

        /// <summary>Starts serving on the port given, or on a free one (0); requests are served one at a time.</summary>
        public Server(int port = 0)
        {
            if (port == 0)
            {
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
            }
            Port = port;
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            new Thread(Serve) { IsBackground = true, Name = "ServiceLayer" }.Start();
        }

        public void Dispose() => listener.Close();

        /// <summary>For runs: serves on the port given (or a free one) until the process is stopped; a second argument is
        /// the session timeout in minutes. Prints the BaseUrl.</summary>
        static void Main(string[] args)
        {
            var server = new Server(args.Length > 0 ? int.Parse(args[0]) : 0);
            if (args.Length > 1) server.SessionTimeout = TimeSpan.FromMinutes(double.Parse(args[1], CultureInfo.InvariantCulture));
            Console.WriteLine(server.BaseUrl);
            Thread.Sleep(Timeout.Infinite);
        }

        void Serve()
        {
            while (true)
            {
                HttpListenerContext ctx;
                try { ctx = listener.GetContext(); }
                catch (Exception) { return; } // stopped
                try { Handle(ctx.Request, ctx.Response); }
                catch (FormatException ex) { Error(ctx.Response, 400, ex.Message); }
                catch (Exception ex) { try { Error(ctx.Response, 500, ex.Message); } catch { } }
            }
        }

        void Handle(HttpListenerRequest req, HttpListenerResponse res)
        {
            var path = req.Url.AbsolutePath;
            if (!path.StartsWith(Root, StringComparison.Ordinal)) { Error(res, 404, "Invalid resource path: " + path); return; }
            var resource = Uri.UnescapeDataString(path.Substring(Root.Length));
            if (resource == "Login" && req.HttpMethod == "POST") { Login(req, res); return; }

            var id = req.Cookies["B1SESSION"]?.Value ?? "";
            if (sessions.TryGetValue(id, out var session) && DateTime.UtcNow - session.LastUsed > SessionTimeout) sessions.Remove(id);
            if (!sessions.TryGetValue(id, out session)) { Error(res, 401, "Invalid session or session already timed out."); return; }
            session.LastUsed = DateTime.UtcNow;
            var db = StandIn.Open(session.CompanyDB);

            if (resource == "Logout") { sessions.Remove(id); res.StatusCode = 204; res.Close(); }
            else if (resource == "CompanyService_GetCompanyInfo") CompanyInfo(db, res);
            else if (req.HttpMethod == "GET") Query(db, resource, req.QueryString, res);
            else Error(res, 405, "Method " + req.HttpMethod + " is not served by the stand-in on " + resource);
        }

        /// <summary>{UserName, Password, CompanyDB}: the user must be in the company's OUSR with that password.</summary>
        void Login(HttpListenerRequest req, HttpListenerResponse res)
        {
            JObject body;
            using (var r = new StreamReader(req.InputStream, Encoding.UTF8)) body = JObject.Parse(r.ReadToEnd());
            var companyDb = (string)body["CompanyDB"] ?? "";
            if (!StandIn.Companies().Contains(companyDb, StringComparer.OrdinalIgnoreCase)) { Error(res, 401, "Company database '" + companyDb + "' not found."); return; }
            var password = StandIn.Open(companyDb).Scalar("SELECT PASSWORD FROM OUSR WHERE USER_CODE = @p0", (string)body["UserName"] ?? "") as string;
            if (password == null || password != (string)body["Password"]) { Error(res, 401, "Login failed: wrong user name or password."); return; }

            var id = Guid.NewGuid().ToString();
            sessions[id] = new Session { CompanyDB = companyDb, LastUsed = DateTime.UtcNow };
            res.AppendHeader("Set-Cookie", "B1SESSION=" + id + "; HttpOnly; path=/b1s");
            Json(res, 200, new JObject
            {
                ["@odata.context"] = BaseUrl + "/$metadata#B1Sessions/$entity",
                ["SessionId"] = id,
                ["SessionTimeout"] = (int)Math.Ceiling(SessionTimeout.TotalMinutes)
            });
        }

        void CompanyInfo(Db db, HttpListenerResponse res)
        {
            var row = db.Query("SELECT CompnyName, Version FROM OADM").Rows.FirstOrDefault() ?? new object[2];
            Json(res, 200, new JObject { ["CompanyName"] = (string)Db.Typed(row[0], 'S'), ["Version"] = (int)Db.Typed(row[1], 'I') });
        }

        /// <summary>The rows of a user-defined object's table (OUDO), with the columns of $select (all without it) and
        /// the rows $filter lets through.</summary>
        void Query(Db db, string entity, NameValueCollection options, HttpListenerResponse res)
        {
            var table = "@" + db.Scalar("SELECT TableName FROM OUDO WHERE Code = @p0", entity);
            if (!db.TableExists(table)) { Error(res, 404, "Invalid resource path: " + entity); return; }
            var other = options.AllKeys.FirstOrDefault(k => k != "$select" && k != "$filter");
            if (other != null) throw new FormatException("Query option " + other + " is not served by the stand-in.");

            var columns = (options["$select"] ?? "").Split(',').Select(c => c.Trim()).Where(c => c != "").ToList();
            if (columns.Count == 0) columns = db.ColumnNames(table).ToList();
            var args = new List<object>();
            var sql = "SELECT " + string.Join(", ", columns.Select(c => Filter.Column(db, table, c))) + " FROM \"" + table + "\"";
            if (options["$filter"] != null) sql += " WHERE " + new Filter(db, table, options["$filter"], args).Sql();

            var t = db.Query(sql, args.ToArray());
            var value = new JArray();
            foreach (var row in t.Rows)
            {
                var o = new JObject();
                for (int k = 0; k < t.Names.Length; k++)
                    o[t.Names[k]] = row[k] == null ? JValue.CreateNull() : t.Kinds[k] == 'D' ? ((DateTime)Db.Typed(row[k], 'D')).ToString("yyyy-MM-dd") : JToken.FromObject(Db.Typed(row[k], t.Kinds[k]));
                value.Add(o);
            }
            Json(res, 200, new JObject { ["@odata.context"] = BaseUrl + "/$metadata#" + entity, ["value"] = value });
        }

        static void Error(HttpListenerResponse res, int status, string message) =>
            Json(res, status, new JObject { ["error"] = new JObject { ["code"] = -status, ["message"] = new JObject { ["lang"] = "en-us", ["value"] = message } } });

        static void Json(HttpListenerResponse res, int status, JObject o)
        {
            var bytes = Encoding.UTF8.GetBytes(o.ToString(Formatting.None));
            res.StatusCode = status;
            res.ContentType = "application/json;odata.metadata=minimal;charset=utf-8";
            res.ContentLength64 = bytes.Length;
            res.OutputStream.Write(bytes, 0, bytes.Length);
            res.Close();
        }
    }
}
