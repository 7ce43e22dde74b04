// Stand-in for the ERP's data API (SAPbobsCOM): incoming (ORCT/RCT2) and outgoing (OVPM/VPM2) payments, with
// the documents each pays.
using System;

namespace SAPbobsCOM
{
    public class Payments : BusinessObject
    {
        internal Payments(Company c, string table, string lines) : base(c, table, "DocEntry") { Invoices = new Payments_Invoices(this, lines); }

        public int DocEntry => I("DocEntry");
        public int DocNum => I("DocNum");
        public int Series { get => I("Series"); set => Put("Series", value); }
        public BoRcptTypes DocType { get => FromCode<BoRcptTypes>(S("DocType"), "CAS"); set => Put("DocType", ToCode(value, "CAS")); }
        public DateTime DocDate { get => D("DocDate"); set => Put("DocDate", value); }
        public DateTime DueDate { get => D("DocDueDate"); set => Put("DocDueDate", value); }
        public DateTime TaxDate { get => D("TaxDate"); set => Put("TaxDate", value); }
        public DateTime VatDate { get => D("VatDate"); set => Put("VatDate", value); }
        public string CardCode { get => S("CardCode"); set => Put("CardCode", value); }
        public string CardName { get => S("CardName"); set => Put("CardName", value); }
        public string CounterReference { get => S("CounterRef"); set => Put("CounterRef", value); }
        public string TransferAccount { get => S("TrsfrAcct"); set => Put("TrsfrAcct", value); }
        public DateTime TransferDate { get => D("TrsfrDate"); set => Put("TrsfrDate", value); }
        public string TransferReference { get => S("TrsfrRef"); set => Put("TrsfrRef", value); }
        public double TransferSum { get => N("TrsfrSum"); set => Put("TrsfrSum", value); }
        public BoYesNoEnum HandWritten { get => YN("Handwrtten"); set => PutYN("Handwrtten", value); }
        public int BPLID { get => I("BPLId"); set => Put("BPLId", value); }
        public Payments_Invoices Invoices { get; }

        internal override void Numbering()
        {
            Put("DocEntry", Db.NextNumber(Table, "DocEntry"));
            Put("DocNum", Db.NextNumber(Table, "DocNum"));
            Put("ObjType", Table == "ORCT" ? "24" : "46");
            if (S("Canceled") == "") Put("Canceled", "N");
            if (S("DocType") == "") Put("DocType", "C");
        }
    }

    public class Payments_Invoices : LineSet
    {
        internal Payments_Invoices(Payments p, string table) : base(p, table, "InvoiceId", "DocNum") { }
        public int DocEntry { get => I("DocEntry"); set => Put("DocEntry", value); }
        public BoRcptInvTypes InvoiceType { get => (BoRcptInvTypes)I("InvType"); set => Put("InvType", ((int)value).ToString()); }
        public int InstallmentId { get => I("InstId"); set => Put("InstId", value); }
        public double SumApplied { get => N("SumApplied"); set => Put("SumApplied", value); }
        public double TotalDiscount { get => N("DcntSum"); set => Put("DcntSum", value); }
    }
}
