// Stand-in for the ERP's data API (SAPbobsCOM): the connection to a company database (StandIn says where it is),
// its transaction, its last error and the factory of its business objects.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;

namespace SAPbobsCOM
{
    public class Company
    {
        int lastErrorCode;
        string lastErrorDescription = "";
        internal string NewObjectKey = "";
        Db db;

        public string Server { get; set; } = "";
        public string CompanyDB { get; set; } = "";
        public string UserName { get; set; } = "";
        public string Password { get; set; } = "";
        public string DbUserName { get; set; } = "";
        public string DbPassword { get; set; } = "";
        public bool UseTrusted { get; set; }
        public BoDataServerTypes DbServerType { get; set; } = StandIn.DbServerType;
        public BoXmlExportTypes XmlExportType { get; set; }
        public bool Connected => db != null;

        internal Db Db => db ?? throw new COMException("You are not connected to a company", -1101);

        internal void ClearError() { lastErrorCode = 0; lastErrorDescription = ""; }
        internal int SetError(int code, string description) { lastErrorCode = code; lastErrorDescription = description; return code; }

        public int GetLastErrorCode() => lastErrorCode;
        public string GetLastErrorDescription() => lastErrorDescription;
        public void GetLastError(out int errCode, out string errMsg) { errCode = lastErrorCode; errMsg = lastErrorDescription; }

        /// <summary>A token for the UI client's GetConnectionContext.</summary>
        public string GetContextCookie() => Guid.NewGuid().ToString("N");

        /// <summary>Takes the login the UI client hands out ("CompanyDB=..;UserName=.."); what it leaves out comes from StandIn.</summary>
        public int SetSboLoginContext(string strContext)
        {
            ClearError();
            // The context is read as plain ';'-separated key=value pairs, and any key other than
            // CompanyDB and UserName is ignored; the real data API takes the opaque string the UI
            // client returns from GetConnectionContext for the cookie.
            var parts = (strContext ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Select(p => p.Split(new[] { '=' }, 2)).Where(p => p.Length == 2)
                .ToDictionary(p => p[0].Trim(), p => p[1].Trim(), StringComparer.OrdinalIgnoreCase);
            CompanyDB = parts.TryGetValue("CompanyDB", out var c) ? c : StandIn.CompanyDB;
            UserName = parts.TryGetValue("UserName", out var u) ? u : StandIn.UserName;
            return 0;
        }

        /// <summary>Opens the company database (created empty from schema.sql the first time).</summary>
        public int Connect()
        {
            ClearError();
            if (string.IsNullOrEmpty(CompanyDB)) return SetError(-111, "Company database not specified");
            // Only CompanyDB is used to open a local database through StandIn, and Server,
            // UserName and Password are never checked here, while the real data API logs on to the
            // company server with them.
            try { db = StandIn.Open(CompanyDB); }
            catch (Exception ex) { return SetError(-10, ex.Message); }
            return 0;
        }

        public void Disconnect() { if (db != null && db.InTransaction) db.End(false); db = null; }

        /// <summary>The user's internal key (OUSR.USERID), or 0 when the company has no such user.</summary>
        public int UserSignature => Convert.ToInt32(Db.Scalar("SELECT IFNULL((SELECT USERID FROM OUSR WHERE USER_CODE = @p0), 0)", UserName));

        public void StartTransaction()
        {
            if (Db.InTransaction) throw new COMException("Transaction has already been started", -5001);
            Db.Begin();
        }

        public bool InTransaction => db != null && db.InTransaction;

        public void EndTransaction(BoWfTransOpt endType)
        {
            if (!InTransaction) throw new COMException("No active transaction found", -5002);
            Db.End(endType == BoWfTransOpt.wf_Commit);
        }

        public string GetNewObjectKey() => NewObjectKey;

        public Recordset GetCompanyList()
        {
            var t = new Table { Names = new[] { "dbName", "cmpName", "versStr", "dbUser" }, Kinds = new[] { 'S', 'S', 'S', 'S' } };
            foreach (var name in StandIn.Companies())
            {
                var d = StandIn.Open(name);
                t.Rows.Add(new object[] { name, d.Scalar("SELECT CompnyName FROM OADM") as string ?? "", "", "" });
            }
            return new Recordset(this, t);
        }

        public CompanyService GetCompanyService() => new CompanyService(this);

        public UserTables UserTables => new UserTables(this);

        public object GetBusinessObject(BoObjectTypes Object)
        {
            var doc = Documents.TableOf(Object);
            if (doc != null) return new Documents(this, Object, doc);
            switch (Object)
            {
                case BoObjectTypes.BoRecordset: return new Recordset(this);
                case BoObjectTypes.BoBridge: return new SBObob(this);
                case BoObjectTypes.oUserTables: return new UserTablesMD(this);
                case BoObjectTypes.oUserFields: return new UserFieldsMD(this);
                case BoObjectTypes.oUserKeys: return new UserKeysMD(this);
                case BoObjectTypes.oUserObjectsMD: return new UserObjectsMD(this);
                case BoObjectTypes.oUserQueries: return new UserQueries(this);
                case BoObjectTypes.oQueryCategories: return new QueryCategories(this);
                case BoObjectTypes.oFormattedSearches: return new FormattedSearches(this);
                case BoObjectTypes.oUserPermissionTree: return new UserPermissionTree(this);
                case BoObjectTypes.oJournalEntries: return new JournalEntries(this);
                case BoObjectTypes.oJournalVouchers: return new JournalVouchers(this);
                case BoObjectTypes.oIncomingPayments: return new Payments(this, "ORCT", "RCT2");
                case BoObjectTypes.oVendorPayments: return new Payments(this, "OVPM", "VPM2");
                case BoObjectTypes.oBusinessPartners: return new BusinessPartners(this);
                case BoObjectTypes.oUsers: return new Users(this);
                case BoObjectTypes.oChartOfAccounts: return new ChartOfAccounts(this);
                case BoObjectTypes.oVatGroups: return new VatGroups(this);
                case BoObjectTypes.oHouseBankAccounts: return new HouseBankAccounts(this);
                case BoObjectTypes.oWizardPaymentMethods: return new WizardPaymentMethods(this);
                case BoObjectTypes.oBusinessPlaces: return new BusinessPlaces(this);
                case BoObjectTypes.oBusinessPartnerGroups: return new BusinessPartnerGroups(this);
                case BoObjectTypes.oPaymentTermsTypes: return new PaymentTermsTypes(this);
                case BoObjectTypes.oCurrencyCodes: return new Currencies(this);
                case BoObjectTypes.oBanks: return new Banks(this);
                case BoObjectTypes.oBankPages: return new BankPages(this);
                case BoObjectTypes.oContacts: return new Contacts(this);
                case BoObjectTypes.oMessages: return new Messages(this);
                case BoObjectTypes.oUserDefaultGroups: return new UserDefaultGroups(this);
                case BoObjectTypes.oStockTransfer: return new StockTransfer(this);
                case BoObjectTypes.oSalesOpportunities: return new SalesOpportunities(this);
                case BoObjectTypes.oProductionOrders: return new ProductionOrders(this);
                // Object types without a case here throw, unlike the real data API, which serves
                // these types.
                default: throw new COMException("GetBusinessObject - object type " + (int)Object + " is not served by the stand-in", -1);
            }
        }

        /// <summary>A business object from the data API's XML (BOM/BO with AdmInfo/Object and one element per table of rows).</summary>
        public object GetBusinessObjectFromXML(string FileName, int Index)
        {
            var bo = XDocument.Load(FileName).Root.Elements("BO").ElementAt(Index);
            var type = (BoObjectTypes)int.Parse(bo.Element("AdmInfo").Element("Object").Value);
            var obj = GetBusinessObject(type);
            // Only journal vouchers are read from XML here, and any other type throws, unlike the
            // real data API.
            if (obj is JournalVouchers jv) jv.ReadXml(bo);
            else throw new COMException("GetBusinessObjectFromXML - object type " + (int)type + " is not served by the stand-in", -1);
            return obj;
        }
    }
}
