// Stand-in for the ERP's data API (SAPbobsCOM): its settings, and the company databases it keeps in SQLite.
// SAPBOBSCOM_DATA     a folder holding one "<CompanyDB>.sqlite" file per company; unset or ":memory:" keeps each
//                     company in memory for the life of the process (what tests use).
// SAPBOBSCOM_COMPANY  the company a context login (SetSboLoginContext without CompanyDB) opens; default SBODEMOIT.
// SAPBOBSCOM_USER     the user of such a login; default manager.
// SAPBOBSCOM_DBTYPE   "HANA" makes Company.DbServerType dst_HANADB; otherwise dst_MSSQL2019.
// A company database that does not exist yet is created by Connect from schema.sql, with no rows.
using System;
using System.Collections.Generic;
using System.IO;

// The UI API stand-in reads the same company databases (its grids, data sources and choose-from-lists).
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Interop.SAPbouiCOM")]
// So does the Service Layer stand-in (its logins and OData reads).
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ServiceLayer")]

namespace SAPbobsCOM
{
    public static class StandIn
    {
        public static string DataPath = Env("SAPBOBSCOM_DATA", ":memory:");
        public static string CompanyDB = Env("SAPBOBSCOM_COMPANY", "SBODEMOIT");
        public static string UserName = Env("SAPBOBSCOM_USER", "manager");
        public static BoDataServerTypes DbServerType =
            string.Equals(Env("SAPBOBSCOM_DBTYPE", ""), "HANA", StringComparison.OrdinalIgnoreCase) ? BoDataServerTypes.dst_HANADB : BoDataServerTypes.dst_MSSQL2019;

        static readonly Dictionary<string, Db> open = new Dictionary<string, Db>(StringComparer.OrdinalIgnoreCase);

        static string Env(string name, string fallback)
        {
            var v = Environment.GetEnvironmentVariable(name);
            return string.IsNullOrEmpty(v) ? fallback : v;
        }

        static bool InMemory => DataPath == ":memory:";

        /// <summary>The login context a UI client hands out for SetSboLoginContext.</summary>
        public static string LoginContext(string companyDb, string userName) => "CompanyDB=" + companyDb + ";UserName=" + userName;

        /// <summary>Forgets a company database (its file too), so that the next Connect creates it afresh.</summary>
        public static void DropCompany(string companyDb)
        {
            lock (open)
            {
                if (open.TryGetValue(companyDb, out var db)) { db.Close(); open.Remove(companyDb); }
                if (!InMemory && File.Exists(FileOf(companyDb))) File.Delete(FileOf(companyDb));
            }
        }

        /// <summary>The names of the company databases there are: the files of the folder, or those opened in memory.</summary>
        public static List<string> Companies()
        {
            lock (open)
            {
                if (InMemory) return new List<string>(open.Keys);
                var res = new List<string>();
                if (Directory.Exists(DataPath))
                    foreach (var f in Directory.GetFiles(DataPath, "*.sqlite")) res.Add(Path.GetFileNameWithoutExtension(f));
                return res;
            }
        }

        static string FileOf(string companyDb) => Path.Combine(DataPath, companyDb + ".sqlite");

        // One connection per company and process, shared by every Company object connected to it.
        internal static Db Open(string companyDb)
        {
            lock (open)
            {
                if (open.TryGetValue(companyDb, out var db)) return db;
                if (!InMemory) Directory.CreateDirectory(DataPath);
                db = new Db(InMemory ? ":memory:" : FileOf(companyDb));
                open[companyDb] = db;
                return db;
            }
        }
    }
}
