// Stand-in for the ERP's data API (SAPbobsCOM): CompanyService (AdminInfo and CompanyInfo from OADM, period
// categories from OACP), its business services (series NNM1/ONNM, countries OCRY, dimensions ODIM, projects OPRJ),
// GeneralService over a user-defined object's "@" table, and the SBObob bridge.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;

namespace SAPbobsCOM
{
    public interface ICompanyService
    {
        AdminInfo GetAdminInfo();
    }

    public class CompanyService : ICompanyService
    {
        readonly Company company;
        internal CompanyService(Company c) { company = c; }

        Row First(string sql, params object[] args)
        {
            var t = company.Db.Query(sql, args);
            var r = new Row();
            if (t.Rows.Count > 0) for (int k = 0; k < t.Names.Length; k++) r[t.Names[k]] = t.Rows[0][k];
            return r;
        }

        internal Row One(string table, string key, object value)
        {
            var r = First("SELECT * FROM \"" + table + "\" WHERE \"" + key + "\" = @p0", value);
            if (r.Count == 0) throw new COMException("No matching records found (ODBC -2028)", -2028);
            return r;
        }

        public AdminInfo GetAdminInfo() => new AdminInfo(company, First("SELECT * FROM OADM"));
        public CompanyInfo GetCompanyInfo() => new CompanyInfo(company, First("SELECT * FROM OADM"));

        public object GetBusinessService(ServiceTypes serviceType)
        {
            switch (serviceType)
            {
                case ServiceTypes.SeriesService: return new SeriesService(company);
                case ServiceTypes.CountriesService: return new CountriesService(company);
                case ServiceTypes.DimensionsService: return new DimensionsService(company);
                case ServiceTypes.ProjectsService: return new ProjectsService(company);
                // Every service type not matched above throws here, whereas the ERP serves the
                // other service types as well.
                default: throw new COMException("GetBusinessService - service not served by the stand-in", -1);
            }
        }

        /// <summary>The service of a user-defined object registered in OUDO.</summary>
        public GeneralService GetGeneralService(string sServiceCode)
        {
            var udo = First("SELECT TableName FROM OUDO WHERE Code = @p0", sServiceCode);
            if (!udo.ContainsKey("TableName")) throw new COMException("GetGeneralService - Invalid UDO code " + sServiceCode, -1);
            return new GeneralService(company, "@" + udo["TableName"]);
        }

        public object GetDataInterface(CompanyServiceDataInterfaces type) =>
            type == CompanyServiceDataInterfaces.csdiPeriodCategory ? new PeriodCategory(company, new Row()) : (object)new PeriodCategoryParams();

        public PeriodCategoryParamsCollection GetPeriods() =>
            new PeriodCategoryParamsCollection(company.Db.Query("SELECT AbsEntry FROM OACP ORDER BY AbsEntry").Rows.Select(r => new PeriodCategoryParams { AbsoluteEntry = Convert.ToInt32(r[0]) }).ToList());

        public PeriodCategory GetPeriod(PeriodCategoryParams pIPeriodCategoryParams)
        {
            var r = First("SELECT * FROM OACP WHERE AbsEntry = @p0", pIPeriodCategoryParams.AbsoluteEntry);
            if (r.Count == 0) throw new COMException("GetPeriod - No matching records found", -2028);
            return new PeriodCategory(company, r);
        }
    }

    /// <summary>Read-only values of one row (OADM and the like).</summary>
    public abstract class RowValues : RowAccess
    {
        readonly Row row;
        internal RowValues(Company c, string table, Row r) { Company = c; Table = table; row = r; }
        internal override Row Current => row;
    }

    public class AdminInfo : RowValues
    {
        internal AdminInfo(Company c, Row r) : base(c, "OADM", r) { }
        public string CompanyName => S("CompnyName");
        public string Address => S("CompnyAddr");
        public string Country => S("Country");
        public string PhoneNumber1 => S("Phone1");
        public string FaxNumber => S("Fax");
        public string eMail => S("E_Mail");
        public string FederalTaxID => S("TaxIdNum");
        public string FederalTaxID2 => S("TaxIdNum2");
        public string FederalTaxID3 => S("TaxIdNum3");
        public string LocalCurrency => S("MainCurncy");
        public string DecimalSeparator => S("DecSep");
        public string ThousandsSeparator => S("ThousSep");
        public int TotalsAccuracy => I("SumDec");
        public BoYesNoEnum UsePASystem => YN("UsePaSys");
        public BoYesNoEnum EnableBranches => YN("MltpBrnchs");
        public string XMLFileFolderPath => S("XmlPath");
        public string SEPACreditorID => S("SEPACredID");
    }

    public class CompanyInfo : RowValues
    {
        internal CompanyInfo(Company c, Row r) : base(c, "OADM", r) { }
        public int Version => I("Version");
        public string CompanyName => S("CompnyName");
    }

    public class PeriodCategoryParams { public int AbsoluteEntry { get; set; } }

    public class PeriodCategoryParamsCollection
    {
        readonly List<PeriodCategoryParams> list;
        internal PeriodCategoryParamsCollection(List<PeriodCategoryParams> l) { list = l; }
        public int Count => list.Count;
        public PeriodCategoryParams Item(object Index) => list[Convert.ToInt32(Index)];
    }

    public class PeriodCategory : RowValues
    {
        internal PeriodCategory(Company c, Row r) : base(c, "OACP", r) { }
        public int AbsoluteEntry => I("AbsEntry");
        public string PeriodName => S("PeriodName");
        public DateTime BeginningofFinancialYear => D("FinancYear");
        public DateTime FromPostingDate => D("F_RefDate");
        public DateTime ToPostingDate => D("T_RefDate");
    }

    // ---- business services ----

    public class DocumentTypeParams { public string Document { get; set; } = ""; public string DocumentSubType { get; set; } = ""; }

    // An interface, as in the host, since its number is its member Series.
    public interface Series
    {
        int Series { get; }
        string Name { get; }
        BoYesNoEnum Locked { get; }
        string PeriodIndicator { get; }
    }

    internal class SeriesRow : RowValues, Series
    {
        internal SeriesRow(Company c, Row r) : base(c, "NNM1", r) { }
        int Series.Series => I("Series");
        public string Name => S("SeriesName");
        public BoYesNoEnum Locked => YN("Locked");
        public string PeriodIndicator => S("Indicator");
    }

    public class SeriesCollection : IEnumerable
    {
        readonly List<Series> list;
        internal SeriesCollection(List<Series> l) { list = l; }
        public int Count => list.Count;
        public Series Item(object Index) => list[Convert.ToInt32(Index)];
        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class SeriesService
    {
        readonly Company company;
        internal SeriesService(Company c) { company = c; }
        /// <summary>
        /// The type argument is ignored and a DocumentTypeParams always comes back, whereas the ERP
        /// returns the interface that the type names.
        /// </summary>
        public object GetDataInterface(SeriesServiceDataInterfaces type) => new DocumentTypeParams();

        List<Series> Read(string where, params object[] args)
        {
            var t = company.Db.Query("SELECT * FROM NNM1 " + where + " ORDER BY Series", args);
            return t.Rows.Select(x => { var r = new Row(); for (int k = 0; k < t.Names.Length; k++) r[t.Names[k]] = x[k]; return (Series)new SeriesRow(company, r); }).ToList();
        }

        public SeriesCollection GetDocumentSeries(DocumentTypeParams pIDocumentTypeParams) =>
            new SeriesCollection(Read("WHERE ObjectCode = @p0", pIDocumentTypeParams.Document));

        /// <summary>The series ONNM names as default for the document type.</summary>
        public Series GetDefaultSeries(DocumentTypeParams pIDocumentTypeParams)
        {
            var s = Read("WHERE Series = (SELECT DfltSeries FROM ONNM WHERE ObjectCode = @p0)", pIDocumentTypeParams.Document);
            if (s.Count == 0) throw new COMException("GetDefaultSeries - No matching records found", -2028);
            return s[0];
        }
    }

    public class CountryParams { public string Code { get; set; } = ""; }

    public class Country : RowValues
    {
        internal Country(Company c, Row r) : base(c, "OCRY", r) { }
        public string Code => S("Code");
        public string Name => S("Name");
    }

    public class CountriesService
    {
        readonly Company company;
        internal CountriesService(Company c) { company = c; }
        /// <summary>
        /// As in SeriesService, the type is ignored here and a CountryParams always comes back,
        /// unlike the ERP.
        /// </summary>
        public object GetDataInterface(CountriesServiceDataInterfaces type) => new CountryParams();
        public Country GetCountry(CountryParams pICountryParams) =>
            new Country(company, company.GetCompanyService().One("OCRY", "Code", pICountryParams.Code));
    }

    public class DimensionParams { public int DimensionCode { get; set; } }

    public class DimensionsParams
    {
        readonly List<DimensionParams> list;
        internal DimensionsParams(List<DimensionParams> l) { list = l; }
        public int Count => list.Count;
        public DimensionParams Item(object Index) => list[Convert.ToInt32(Index)];
    }

    public class Dimension : RowValues
    {
        internal Dimension(Company c, Row r) : base(c, "ODIM", r) { }
        public int DimensionCode => I("DimCode");
        public string DimensionDescription => S("DimDesc");
        public BoYesNoEnum IsActive => YN("DimActive");
    }

    public class DimensionsService
    {
        readonly Company company;
        internal DimensionsService(Company c) { company = c; }
        /// <summary>
        /// The type is ignored here and a DimensionParams always comes back, unlike the ERP, which
        /// returns the interface that the type names.
        /// </summary>
        public object GetDataInterface(DimensionsServiceDataInterfaces type) => new DimensionParams();
        public DimensionsParams GetDimensionList() =>
            new DimensionsParams(company.Db.Query("SELECT DimCode FROM ODIM ORDER BY DimCode").Rows.Select(r => new DimensionParams { DimensionCode = Convert.ToInt32(r[0]) }).ToList());
        public Dimension GetDimension(DimensionParams pIDimensionParams) =>
            new Dimension(company, company.GetCompanyService().One("ODIM", "DimCode", pIDimensionParams.DimensionCode));
    }

    public class ProjectParams { public string Code { get; set; } = ""; }

    public class Project : RowValues
    {
        internal Project(Company c, Row r) : base(c, "OPRJ", r) { }
        public string Code => S("PrjCode");
        public string Name => S("PrjName");
        public DateTime ValidFrom => D("ValidFrom");
        public DateTime ValidTo => D("ValidTo");
        public BoYesNoEnum Active => YN("Active");
    }

    public interface IProjectsService
    {
        object GetDataInterface(ProjectsServiceDataInterfaces type);
        Project GetProject(ProjectParams pIProjectParams);
    }

    public class ProjectsService : IProjectsService
    {
        readonly Company company;
        internal ProjectsService(Company c) { company = c; }
        /// <summary>
        /// The type is ignored here and a ProjectParams always comes back, unlike the ERP, which
        /// returns the interface that the type names.
        /// </summary>
        public object GetDataInterface(ProjectsServiceDataInterfaces type) => new ProjectParams();
        public Project GetProject(ProjectParams pIProjectParams) =>
            new Project(company, company.GetCompanyService().One("OPRJ", "PrjCode", pIProjectParams.Code));
    }

    // ---- user-defined objects ----

    public class GeneralDataParams
    {
        internal readonly Row Values = new Row();
        public void SetProperty(string Name, object Value) => Values[Name] = Value;
        public object GetProperty(string Name) => Values.TryGetValue(Name, out var v) ? v : null;
    }

    public class GeneralData
    {
        readonly Company company;
        readonly string table;
        internal Row Values = new Row();
        internal GeneralData(Company c, string t) { company = c; table = t; }
        public void SetProperty(string Name, object Value) => Values[Name] = Value;
        public object GetProperty(string Name)
        {
            if (!company.Db.ColumnExists(table, Name)) throw new COMException("GetProperty - Invalid field name " + Name, -1);
            return Db.Typed(Values.TryGetValue(Name, out var v) ? v : null, company.Db.ColumnKind(table, Name));
        }
    }

    /// <summary>Adds, reads and updates the rows of a master-data user-defined object, by Code.</summary>
    public class GeneralService
    {
        readonly Company company;
        readonly string table;
        internal GeneralService(Company c, string t) { company = c; table = t; }

        public object GetDataInterface(GeneralServiceDataInterfaces type) =>
            type == GeneralServiceDataInterfaces.gsGeneralDataParams ? (object)new GeneralDataParams() : new GeneralData(company, table);

        /// <summary>
        /// Rows are checked, returned and looked up by Code alone, in Add, GetByParams and Update.
        /// A document-type user-defined object, which the ERP keys and returns by DocEntry, is
        /// therefore not served as the ERP serves it.
        /// </summary>
        public GeneralDataParams Add(GeneralData pIGeneralData)
        {
            var db = company.Db;
            var r = pIGeneralData.Values;
            if (db.ColumnExists(table, "DocEntry")) r["DocEntry"] = db.NextNumber(table, "DocEntry");
            if (db.Scalar("SELECT COUNT(*) FROM \"" + table + "\" WHERE Code = @p0", r.TryGetValue("Code", out var code) ? code : null).ToString() != "0")
                throw new COMException("This entry already exists in the following tables (" + table + ")", -2035);
            BusinessObject.Insert(db, table, r);
            var res = new GeneralDataParams();
            res.SetProperty("Code", code);
            return res;
        }

        public GeneralData GetByParams(GeneralDataParams pIGeneralParams)
        {
            var t = company.Db.Query("SELECT * FROM \"" + table + "\" WHERE Code = @p0", pIGeneralParams.GetProperty("Code"));
            if (t.Rows.Count == 0) throw new COMException("No matching records found (ODBC -2028)", -2028);
            var d = new GeneralData(company, table);
            for (int k = 0; k < t.Names.Length; k++) d.Values[t.Names[k]] = t.Rows[0][k];
            return d;
        }

        public void Update(GeneralData pIGeneralData)
        {
            var r = pIGeneralData.Values;
            var cols = r.Keys.Where(c => company.Db.ColumnExists(table, c) && c != "Code").ToList();
            if (company.Db.Exec("UPDATE \"" + table + "\" SET " + string.Join(", ", cols.Select((c, i) => "\"" + c + "\" = @p" + (i + 1))) + " WHERE Code = @p0",
                                new[] { r.TryGetValue("Code", out var code) ? code : null }.Concat(cols.Select(c => r[c])).ToArray()) == 0)
                throw new COMException("No matching records found (ODBC -2028)", -2028);
        }
    }

    // ---- SBObob ----

    /// <summary>Formats and conversions by the company's settings (OADM), rates (ORTT) and permissions (OUSR, USR3).</summary>
    public class SBObob
    {
        readonly Company company;
        internal SBObob(Company c) { company = c; }

        Recordset One(string name, char kind, object v) =>
            new Recordset(company, new Table { Names = new[] { name }, Kinds = new[] { kind }, Rows = { new[] { v } } });

        AdminInfo Admin => company.GetCompanyService().GetAdminInfo();

        string DatePattern()
        {
            var a = Admin;
            var sep = a.S("DateSep") == "" ? "/" : a.S("DateSep");
            var p = new[] { "dd/MM/yy", "dd/MM/yyyy", "MM/dd/yy", "MM/dd/yyyy", "yyyy/MM/dd", "dd/MMMM/yyyy", "yy/MM/dd" };
            int f = a.I("DateFormat");
            return (f >= 0 && f < p.Length ? p[f] : p[1]).Replace("/", "'" + sep + "'");
        }

        /// <summary>The ERP's null date (30/12/1899), an unset date, gives an empty text.</summary>
        public Recordset Format_DateToString(DateTime Date) => One("Date", 'S', Date == Db.NullDate ? "" : Date.ToString(DatePattern(), CultureInfo.InvariantCulture));

        /// <summary>Reads a date written yyyyMMdd or in the company's date format; an empty text is the null date.</summary>
        public Recordset Format_StringToDate(string Date)
        {
            if (Date == "") return One("Date", 'D', Db.NullDate);
            if (DateTime.TryParseExact(Date, new[] { "yyyyMMdd", DatePattern() }, CultureInfo.InvariantCulture, DateTimeStyles.None, out var d))
                return One("Date", 'D', d);
            throw new COMException("Format_StringToDate - Invalid date " + Date, -1);
        }

        public Recordset Format_MoneyToString(double Money, BoMoneyPrecisionTypes Precision)
        {
            var a = Admin;
            var nf = new NumberFormatInfo
            {
                NumberDecimalSeparator = a.DecimalSeparator == "" ? "." : a.DecimalSeparator,
                NumberGroupSeparator = a.ThousandsSeparator,
                NumberDecimalDigits = Precision == BoMoneyPrecisionTypes.mpt_Sum ? a.TotalsAccuracy : a.I(new[] { "SumDec", "PriceDec", "RateDec", "QtyDec", "PercentDec" }[(int)Precision]),
            };
            return One("Money", 'S', Money.ToString("N", nf));
        }

        public void SetCurrencyRate(string Currency, DateTime Date, double Rate, bool UpdateIfExists)
        {
            var db = company.Db;
            if (db.Scalar("SELECT COUNT(*) FROM ORTT WHERE Currency = @p0 AND RateDate = @p1", Currency, Date.Date).ToString() != "0")
            {
                if (UpdateIfExists) db.Exec("UPDATE ORTT SET Rate = @p2 WHERE Currency = @p0 AND RateDate = @p1", Currency, Date.Date, Rate);
            }
            else db.Exec("INSERT INTO ORTT (Currency, RateDate, Rate) VALUES (@p0, @p1, @p2)", Currency, Date.Date, Rate);
        }

        /// <summary>Full for a superuser; otherwise the user's USR3 setting (F, R or N) for the permission, none when unset.</summary>
        public Recordset GetSystemPermission(string UserCode, string PermissionID)
        {
            var db = company.Db;
            var t = db.Query("SELECT u.SUPERUSER, p.Permission FROM OUSR u LEFT JOIN USR3 p ON p.UserLink = u.USERID AND p.PermId = @p1 WHERE u.USER_CODE = @p0", UserCode, PermissionID);
            var perm = t.Rows.Count == 0 ? BoPermission.boper_None
                : (t.Rows[0][0] as string) == "Y" ? BoPermission.boper_Full
                : (t.Rows[0][1] as string) == "F" ? BoPermission.boper_Full : (t.Rows[0][1] as string) == "R" ? BoPermission.boper_ReadOnly : BoPermission.boper_None;
            return One("Permission", 'I', (int)perm);
        }
    }
}
