// Stand-in for the ERP's data API (SAPbobsCOM): incoming (ORCT/RCT2) and outgoing (OVPM/VPM2) payments, with
// the documents each pays; adding one adds what it applies (and its discount) to the paid amount of each document's
// instalment (<T>6) and of the document, closing what is paid in full.
using System;
using System.Linq;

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

        /// <summary>
        /// Adding a payment here only inserts its rows and raises the paid amounts and statuses of
        /// the documents it names; unlike the ERP, which posts a journal entry for each payment, it
        /// posts no journal entry.
        /// </summary>
        public override int Add() => Try(() =>
        {
            if (base.Add() != 0) throw new DataApiException(Company.GetLastErrorCode(), Company.GetLastErrorDescription());
            foreach (var l in Invoices.rows.Where(r => r.ContainsKey("DocEntry")))
            {
                var b = Documents.TableOf((BoObjectTypes)int.Parse(l.TryGetValue("InvType", out var t) ? Convert.ToString(t) : "13")) ?? throw new DataApiException(-5002, "Invalid document type");
                double sum = Convert.ToDouble(l.TryGetValue("SumApplied", out var a) ? a ?? 0 : 0) + Convert.ToDouble(l.TryGetValue("DcntSum", out var d) ? d ?? 0 : 0);
                object doc = l["DocEntry"], inst = l.TryGetValue("InstId", out var n) && Convert.ToInt32(n ?? 0) > 0 ? n : 1;
                Db.Exec("UPDATE " + b + "6 SET PaidToDate = COALESCE(PaidToDate, 0) + CASE WHEN InsTotal < 0 THEN -@p2 ELSE @p2 END WHERE DocEntry = @p0 AND InstlmntID = @p1", doc, inst, sum);
                Db.Exec("UPDATE " + b + "6 SET Status = CASE WHEN ABS(PaidToDate) >= ABS(InsTotal) - 0.005 THEN 'C' ELSE 'O' END WHERE DocEntry = @p0", doc);
                Db.Exec("UPDATE O" + b + " SET PaidToDate = (SELECT SUM(PaidToDate) FROM " + b + "6 WHERE DocEntry = @p0), DocStatus = CASE WHEN EXISTS (SELECT 1 FROM " + b +
                        "6 WHERE DocEntry = @p0 AND Status = 'O') THEN 'O' ELSE 'C' END WHERE DocEntry = @p0", doc);
            }
        });

        internal override void Numbering()
        {
            Put("DocEntry", Db.NextNumber(Table, "DocEntry"));
            // The number comes from the table's highest DocNum plus one and ignores Series, unlike
            // the ERP, which takes the next number of the payment's document series.
            Put("DocNum", Db.NextNumber(Table, "DocNum"));
            Put("ObjType", Table == "ORCT" ? "24" : "46");
            if (S("Canceled") == "") Put("Canceled", "N");
            if (S("DocType") == "") Put("DocType", "C");
            if (S("CardName") == "") Put("CardName", Db.Query("SELECT CardName FROM OCRD WHERE CardCode = @p0", S("CardCode")).Rows.Select(r => r[0]).FirstOrDefault());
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
