// Stand-in for the report engine (CrystalDecisions): the shared types that the add-on names. A connection keeps what
// it is told; nothing connects with it, since a report gets its data only from SetDataSource here.
using System;
using System.Collections.Generic;

namespace CrystalDecisions.Shared
{
    public enum ExportFormatType { PortableDocFormat }

    public enum AreaSectionKind { PageHeader, GroupHeader, Detail, GroupFooter, PageFooter }

    public interface IParameterField
    {
        string Name { get; }
    }

    public interface IConnectionInfo
    {
        string ServerName { get; }
        string DatabaseName { get; }
        string UserID { get; }
        bool IntegratedSecurity { get; }
        NameValuePairs2 LogonProperties { get; }
        void SetConnection(string server, string database, bool integratedSecurity);
        void SetConnection(string server, string database, string user, string password);
        void SetLogon(string user, string password);
    }

    public class ConnectionInfo : IConnectionInfo
    {
        public string ServerName { get; private set; } = "";
        public string DatabaseName { get; private set; } = "";
        public string UserID { get; private set; } = "";
        public bool IntegratedSecurity { get; private set; }
        public NameValuePairs2 LogonProperties { get; } = new NameValuePairs2();

        public void SetConnection(string server, string database, bool integratedSecurity)
        {
            ServerName = server;
            DatabaseName = database;
            IntegratedSecurity = integratedSecurity;
        }

        public void SetConnection(string server, string database, string user, string password)
        {
            SetConnection(server, database, false);
            SetLogon(user, password);
        }

        /// <summary>
        /// The password is dropped in this stub, unlike CrystalDecisions' ConnectionInfo, which
        /// keeps it in its Password property.
        /// </summary>
        public void SetLogon(string user, string password) => UserID = user;
    }

    public class NameValuePairs2 : Dictionary<string, object>
    {
        public NameValuePairs2() : base(StringComparer.OrdinalIgnoreCase) { }

        public void Set(string name, object value) => this[name] = value;
    }

    public class RequestContext { }

    public class ReportPageRequestContext : RequestContext { }

    public class PageRequestContext : ReportPageRequestContext { }

    public class ExportOptions { }
}
