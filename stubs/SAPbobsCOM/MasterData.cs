// Stand-in for the ERP's data API (SAPbobsCOM): master data and the other objects the add-on reads or adds, each on
// its host table (OCRD, OUSR, OACT, OVTG, DSC1, OPYM, OBPL, OCRG, OCTG, OCRN, ODSC, OBNK, OCLG, OALR, OUDG, ...).
using System;
using System.Linq;

namespace SAPbobsCOM
{
    public class BusinessPartners : BusinessObject
    {
        internal BusinessPartners(Company c) : base(c, "OCRD", "CardCode") { BPBankAccounts = new BPBankAccounts(this); }
        public string CardCode { get => S("CardCode"); set => Put("CardCode", value); }
        public string CardName { get => S("CardName"); set => Put("CardName", value); }
        public BoCardTypes CardType { get => FromCode<BoCardTypes>(S("CardType"), "CSL"); set => Put("CardType", ToCode(value, "CSL")); }
        public BoCardCompanyTypes CompanyPrivate { get => FromCode<BoCardCompanyTypes>(S("CmpPrivate"), "CIGE"); set => Put("CmpPrivate", ToCode(value, "CIGE")); }
        public string Address { get => S("Address"); set => Put("Address", value); }
        public string ZipCode { get => S("ZipCode"); set => Put("ZipCode", value); }
        public string City { get => S("City"); set => Put("City", value); }
        public string Country { get => S("Country"); set => Put("Country", value); }
        public string BillToState { get => S("State1"); set => Put("State1", value); }
        public string FederalTaxID { get => S("LicTradNum"); set => Put("LicTradNum", value); }
        public string AdditionalID { get => S("AddID"); set => Put("AddID", value); }
        public string DefaultBankCode { get => S("BankCode"); set => Put("BankCode", value); }
        public string DefaultAccount { get => S("DflAccount"); set => Put("DflAccount", value); }
        public BoYesNoEnum PaymentBlock { get => YN("PaymBlock"); set => PutYN("PaymBlock", value); }
        public int PaymentBlockDescription { get => I("PyBlckDesc"); set => Put("PyBlckDesc", value); }
        public BPBankAccounts BPBankAccounts { get; }
    }

    public class BPBankAccounts : LineSet
    {
        internal BPBankAccounts(BusinessPartners bp) : base(bp, "OCRB", "LineNum", "CardCode") { }
        public string BankCode { get => S("BankCode"); set => Put("BankCode", value); }
        public string AccountNo { get => S("Account"); set => Put("Account", value); }
        public string IBAN { get => S("IBAN"); set => Put("IBAN", value); }
    }

    public class Users : BusinessObject
    {
        internal Users(Company c) : base(c, "OUSR", "USERID") { }
        public int InternalKey => I("USERID");
        public string UserCode { get => S("USER_CODE"); set => Put("USER_CODE", value); }
        public string UserName { get => S("U_NAME"); set => Put("U_NAME", value); }
        public string eMail { get => S("E_Mail"); set => Put("E_Mail", value); }
        public BoYesNoEnum Superuser { get => YN("SUPERUSER"); set => PutYN("SUPERUSER", value); }
        internal override void Numbering() => Put("USERID", Db.NextNumber(Table, "USERID"));
    }

    public class ChartOfAccounts : BusinessObject
    {
        internal ChartOfAccounts(Company c) : base(c, "OACT", "AcctCode") { }
        public string Code { get => S("AcctCode"); set => Put("AcctCode", value); }
        public string Name { get => S("AcctName"); set => Put("AcctName", value); }
    }

    public class VatGroups : BusinessObject
    {
        internal VatGroups(Company c) : base(c, "OVTG", "Code") { VatGroups_Lines = new VatGroups_Lines(this); }
        public string Code { get => S("Code"); set => Put("Code", value); }
        public string Name { get => S("Name"); set => Put("Name", value); }
        public double NonDeduct { get => N("NonDedct"); set => Put("NonDedct", value); }
        public BoVatCategoryEnum Category { get => FromCode<BoVatCategoryEnum>(S("Category"), "IO"); set => Put("Category", ToCode(value, "IO")); }
        public VatGroups_Lines VatGroups_Lines { get; }
    }

    /// <summary>The rates of a VAT group by date (VTG1).</summary>
    public class VatGroups_Lines : LineSet
    {
        internal VatGroups_Lines(VatGroups g) : base(g, "VTG1", "LineNum", "Code") { }
        public double Rate { get => N("Rate"); set => Put("Rate", value); }
        public DateTime Effectivefrom { get => D("EffecDate"); set => Put("EffecDate", value); }
    }

    public class HouseBankAccounts : BusinessObject
    {
        internal HouseBankAccounts(Company c) : base(c, "DSC1", "AbsEntry") { }
        public int AbsoluteEntry => I("AbsEntry");
        public string BankCode { get => S("BankCode"); set => Put("BankCode", value); }
        public string AccNo { get => S("Account"); set => Put("Account", value); }
        public string Branch { get => S("Branch"); set => Put("Branch", value); }
        public string IBAN { get => S("IBAN"); set => Put("IBAN", value); }
        public string ControlKey { get => S("ControlKey"); set => Put("ControlKey", value); }
        public string GLAccount { get => S("GLAccount"); set => Put("GLAccount", value); }
        public string BankKey { get => S("BankKey"); set => Put("BankKey", value); }
        public string BICSwiftCode { get => S("SwiftNum"); set => Put("SwiftNum", value); }
        internal override void Numbering() => Put("AbsEntry", Db.NextNumber(Table, "AbsEntry"));
    }

    public class WizardPaymentMethods : BusinessObject
    {
        internal WizardPaymentMethods(Company c) : base(c, "OPYM", "PayMethCod") { }
        public string PaymentMethodCode { get => S("PayMethCod"); set => Put("PayMethCod", value); }
        public string Description { get => S("Descript"); set => Put("Descript", value); }
        public string DefaultAccount { get => S("BnkDflt"); set => Put("BnkDflt", value); }
        public string GLAccount { get => S("GLAccount"); set => Put("GLAccount", value); }
        public BoPaymentMeansEnum PaymentMeans { get => FromCode<BoPaymentMeansEnum>(S("BankTransf"), "CTB"); set => Put("BankTransf", ToCode(value, "CTB")); }
    }

    public class BusinessPlaces : BusinessObject
    {
        internal BusinessPlaces(Company c) : base(c, "OBPL", "BPLId") { }
        public int BPLID => I("BPLId");
        public string BPLName { get => S("BPLName"); set => Put("BPLName", value); }
    }

    public class BusinessPartnerGroups : BusinessObject
    {
        internal BusinessPartnerGroups(Company c) : base(c, "OCRG", "GroupCode") { }
        public int Code => I("GroupCode");
        public string Name { get => S("GroupName"); set => Put("GroupName", value); }
    }

    public class PaymentTermsTypes : BusinessObject
    {
        internal PaymentTermsTypes(Company c) : base(c, "OCTG", "GroupNum") { }
        public int GroupNumber => I("GroupNum");
        public string PaymentTermsGroupName { get => S("PymntGroup"); set => Put("PymntGroup", value); }
    }

    public class Currencies : BusinessObject
    {
        internal Currencies(Company c) : base(c, "OCRN", "CurrCode") { }
        public string Code { get => S("CurrCode"); set => Put("CurrCode", value); }
        public string Name { get => S("CurrName"); set => Put("CurrName", value); }
        public string InternationalDescription { get => S("ISOCurrCod"); set => Put("ISOCurrCod", value); }
    }

    public class Banks : BusinessObject
    {
        internal Banks(Company c) : base(c, "ODSC", "BankCode") { }
        public string BankCode { get => S("BankCode"); set => Put("BankCode", value); }
        public string BankName { get => S("BankName"); set => Put("BankName", value); }
    }

    public class BankPages : BusinessObject
    {
        internal BankPages(Company c) : base(c, "OBNK", "AcctCode", "Sequence") { }
        public string CardCode { get => S("CardCode"); set => Put("CardCode", value); }
    }

    public class Contacts : BusinessObject
    {
        internal Contacts(Company c) : base(c, "OCLG", "ClgCode") { }
        public int ContactCode => I("ClgCode");
        public string CardCode { get => S("CardCode"); set => Put("CardCode", value); }
        public BoActivities Activity { get => FromCode<BoActivities>(S("Action"), "CMTONP"); set => Put("Action", ToCode(value, "CMTONP")); }
        public int ActivityType { get => I("CntctType"); set => Put("CntctType", value); }
        public int HandledBy { get => I("AttendUser"); set => Put("AttendUser", value); }
        public string Details { get => S("Details"); set => Put("Details", value); }
        public string Notes { get => S("Notes"); set => Put("Notes", value); }
        public DateTime StartDate { get => D("Recontact"); set => Put("Recontact", value); }
        public DateTime StartTime { get => D("BeginTime"); set => Put("BeginTime", value); }
        public BoYesNoEnum Closed { get => YN("Closed"); set => PutYN("Closed", value); }
        internal override void Numbering() => Put("ClgCode", Db.NextNumber(Table, "ClgCode"));
    }

    /// <summary>An internal message (OALR), its recipients (OAIB) and its attached files (ATC1).</summary>
    public class Messages : BusinessObject
    {
        /// <summary>
        /// Adding a message here only writes its rows to OALR, OAIB and ATC1 and sends no e-mail,
        /// unlike the ERP, which also mails the recipients marked SendEmail when its mail service
        /// is set up.
        /// </summary>
        internal Messages(Company c) : base(c, "OALR", "Code") { Recipients = new Recipients(this); Attachments = new Attachments(this); }
        public string Subject { get => S("Subject"); set => Put("Subject", value); }
        public string MessageText { get => S("UserText"); set => Put("UserText", value); }
        public Recipients Recipients { get; }
        public Attachments Attachments { get; }
        internal override void Numbering() { Put("Code", Db.NextNumber(Table, "Code")); Put("UserSign", Company.UserSignature); }
    }

    public class Recipients : LineSet
    {
        internal Recipients(Messages m) : base(m, "OAIB", "LineNum", "AlertCode") { }
        public BoMsgRcpTypes UserType { get => (BoMsgRcpTypes)I("UserType"); set => Put("UserType", (int)value); }
        public string UserCode { get => S("UserCode"); set => Put("UserCode", value); }
        public string NameTo { get => S("NameTo"); set => Put("NameTo", value); }
        public string EmailAddress { get => S("EmailAddr"); set => Put("EmailAddr", value); }
        public BoYesNoEnum SendInternal { get => YN("SendIntrnl"); set => PutYN("SendIntrnl", value); }
        public BoYesNoEnum SendEmail { get => YN("SendEmail"); set => PutYN("SendEmail", value); }
    }

    public class Attachments : LineSet
    {
        internal Attachments(Messages m) : base(m, "ATC1", "Line", "AbsEntry") { }
        public Attachment Item(object Index) { SetCurrentLine(Convert.ToInt32(Index)); return new Attachment(this); }
    }

    public class Attachment
    {
        readonly Attachments owner;
        internal Attachment(Attachments a) { owner = a; }
        public string FileName { get => owner.S("FileName"); set => owner.Put("FileName", value); }
    }

    public class UserDefaultGroups : BusinessObject
    {
        internal UserDefaultGroups(Company c) : base(c, "OUDG", "Code") { }
        public string BPforInvoicePayment { get => S("PaymentBP"); set => Put("PaymentBP", value); }
    }

    public class StockTransfer : BusinessObject
    {
        internal StockTransfer(Company c) : base(c, "OWTR", "DocEntry") { }
        public string CardCode { get => S("CardCode"); set => Put("CardCode", value); }
    }

    public class SalesOpportunities : BusinessObject
    {
        internal SalesOpportunities(Company c) : base(c, "OOPR", "OpprId") { }
        public string CardCode { get => S("CardCode"); set => Put("CardCode", value); }
    }

    public class ProductionOrders : BusinessObject
    {
        internal ProductionOrders(Company c) : base(c, "OWOR", "DocEntry") { }
        public string CustomerCode { get => S("CardCode"); set => Put("CardCode", value); }
    }
}
