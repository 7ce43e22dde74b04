// Stand-in for the ERP's data API (SAPbobsCOM): marketing documents and drafts on their host tables
// (header O<T>, lines <T>1, special lines <T>10, tax extension <T>12, e.g. OINV/INV1, OPCH/PCH1, ODRF/DRF1).
using System;
using System.Collections.Generic;
using System.Linq;

namespace SAPbobsCOM
{
    public class Documents : BusinessObject
    {
        static readonly Dictionary<BoObjectTypes, string> Bases = new Dictionary<BoObjectTypes, string>
        {
            { BoObjectTypes.oInvoices, "INV" }, { BoObjectTypes.oCreditNotes, "RIN" }, { BoObjectTypes.oDeliveryNotes, "DLN" },
            { BoObjectTypes.oReturns, "RDN" }, { BoObjectTypes.oOrders, "RDR" }, { BoObjectTypes.oQuotations, "QUT" },
            { BoObjectTypes.oPurchaseInvoices, "PCH" }, { BoObjectTypes.oPurchaseCreditNotes, "RPC" }, { BoObjectTypes.oPurchaseDeliveryNotes, "PDN" },
            { BoObjectTypes.oPurchaseReturns, "RPD" }, { BoObjectTypes.oPurchaseOrders, "POR" }, { BoObjectTypes.oDrafts, "DRF" },
            { BoObjectTypes.oDownPayments, "DPI" }, { BoObjectTypes.oPurchaseDownPayments, "DPO" },
            { BoObjectTypes.oCorrectionPurchaseInvoice, "CPI" }, { BoObjectTypes.oCorrectionPurchaseInvoiceReversal, "CPV" },
            { BoObjectTypes.oCorrectionInvoice, "CSI" }, { BoObjectTypes.oCorrectionInvoiceReversal, "CSV" },
        };

        internal static string TableOf(BoObjectTypes t) => Bases.TryGetValue(t, out var b) ? b : null;

        /// <summary>The tables sharing a table's user fields: every document's header (O&lt;T&gt;) or lines (&lt;T&gt;1), as in the ERP; else the table.</summary>
        internal static IEnumerable<string> Kin(string table)
        {
            foreach (var (pre, suf) in new[] { ("O", ""), ("", "1") })
                if (Bases.Values.Any(b => string.Equals(table, pre + b + suf, StringComparison.OrdinalIgnoreCase))) return Bases.Values.Select(b => pre + b + suf);
            return new[] { table };
        }

        readonly BoObjectTypes type;
        readonly string b;

        internal Documents(Company c, BoObjectTypes type, string b) : base(c, "O" + b, "DocEntry")
        {
            this.type = type; this.b = b;
            Lines = new Document_Lines(this, b + "1");
            SpecialLines = new Document_SpecialLines(this, b + "10");
            TaxExtension = new TaxExtension(this, b + "12");
        }

        public int DocEntry => I("DocEntry");
        public int DocNum { get => I("DocNum"); set => Put("DocNum", value); }
        public int Series { get => I("Series"); set => Put("Series", value); }
        public DateTime DocDate { get => D("DocDate"); set => Put("DocDate", value); }
        public DateTime DocDueDate { get => D("DocDueDate"); set => Put("DocDueDate", value); }
        public DateTime TaxDate { get => D("TaxDate"); set => Put("TaxDate", value); }
        public string CardCode { get => S("CardCode"); set => Put("CardCode", value); }
        public string CardName { get => S("CardName"); set => Put("CardName", value); }
        public string NumAtCard { get => S("NumAtCard"); set => Put("NumAtCard", value); }
        public string Address { get => S("Address"); set => Put("Address", value); }
        public string Comments { get => S("Comments"); set => Put("Comments", value); }
        public string DocCurrency { get => S("DocCur"); set => Put("DocCur", value); }
        public BoObjectTypes DocObjectCode { get => (BoObjectTypes)int.Parse(DocObjectCodeEx); set => Put("ObjType", ((int)value).ToString()); }
        public string DocObjectCodeEx { get => S("ObjType") == "" ? ((int)type).ToString() : S("ObjType"); set => Put("ObjType", value); }
        public BoDocumentTypes DocType { get => FromCode<BoDocumentTypes>(S("DocType"), "IS"); set => Put("DocType", ToCode(value, "IS")); }
        public int FinancialPeriod => I("FinncPriod");
        public int TransNum => I("TransId");
        public double DocTotal { get => N("DocTotal"); set => Put("DocTotal", value); }
        public double DocTotalFc { get => N("DocTotalFC"); set => Put("DocTotalFC", value); }
        public double DocTotalSys => N("DocTotalSy");
        public double VatSum { get => N("VatSum"); set => Put("VatSum", value); }
        public double VatSumFc => N("VatSumFC");
        public double VatSumSys => N("VatSumSy");
        public BoYesNoEnum PaymentBlock { get => YN("PayBlock"); set => PutYN("PayBlock", value); }
        public int PaymentBlockEntry { get => I("PayBlckRef"); set => Put("PayBlckRef", value); }
        public Document_Lines Lines { get; }
        public Document_SpecialLines SpecialLines { get; }
        public TaxExtension TaxExtension { get; }

        internal override void Numbering()
        {
            Put("DocEntry", Db.NextNumber(Table, "DocEntry"));
            if (I("DocNum") == 0) Put("DocNum", Db.NextNumber(Table, "DocNum"));
            if (S("ObjType") == "") Put("ObjType", ((int)type).ToString());
            if (S("DocStatus") == "") Put("DocStatus", "O");
            if (S("CANCELED") == "") Put("CANCELED", "N");
        }

        /// <summary>Turns the loaded draft into the document of its type: the new document takes its rows, the draft goes.</summary>
        public int SaveDraftToDocument()
        {
            if (type != BoObjectTypes.oDrafts) return Company.SetError(-10, "SaveDraftToDocument - the object is no draft");
            var target = (BusinessObject)Company.GetBusinessObject((BoObjectTypes)int.Parse(DocObjectCodeEx));
            var doc = (Documents)target;
            doc.row = new Row(row);
            foreach (var k in new[] { "DocEntry", "DocNum" }) doc.row.Remove(k);
            for (int i = 0; i < Children.Count; i++) doc.Children[i].rows = Children[i].rows.Select(r => new Row(r)).ToList();
            return Try(() =>
            {
                if (doc.Add() != 0) throw new DataApiException(Company.GetLastErrorCode(), Company.GetLastErrorDescription());
                var key = Company.NewObjectKey;
                foreach (var c in Children) c.Delete(this);
                Db.Exec("DELETE FROM \"" + Table + "\" WHERE DocEntry = @p0", DocEntry);
                Company.NewObjectKey = key;
            });
        }
    }

    public class Document_Lines : LineSet
    {
        internal Document_Lines(Documents d, string table) : base(d, table, "LineNum", "DocEntry") { }
        public int LineNum => I("LineNum");
        public string ItemCode { get => S("ItemCode"); set => Put("ItemCode", value); }
        public string AccountCode { get => S("AcctCode"); set => Put("AcctCode", value); }
        public BoDocLineType LineType { get => S("LineType") == "A" ? BoDocLineType.dlt_Alternative : BoDocLineType.dlt_Regular; set => Put("LineType", value == BoDocLineType.dlt_Alternative ? "A" : "R"); }
        public int BaseEntry { get => I("BaseEntry"); set => Put("BaseEntry", value); }
        public int BaseType { get => I("BaseType"); set => Put("BaseType", value); }
        public int BaseLine { get => I("BaseLine"); set => Put("BaseLine", value); }
        public double LineTotal { get => N("LineTotal"); set => Put("LineTotal", value); }
        public double Quantity { get => N("Quantity"); set => Put("Quantity", value); }
        public string VatGroup { get => S("VatGroup"); set => Put("VatGroup", value); }
    }

    public class Document_SpecialLines : LineSet
    {
        internal Document_SpecialLines(Documents d, string table) : base(d, table, "LineSeq", "DocEntry") { }
        public int AfterLineNumber { get => I("AftLineNum"); set => Put("AftLineNum", value); }
        public int OrderNumber { get => I("OrderNum"); set => Put("OrderNum", value); }
        public string LineText { get => S("LineText"); set => Put("LineText", value); }
    }

    /// <summary>The document's one row of tax data (the bill-to city and country among them).</summary>
    public class TaxExtension : LineSet
    {
        internal TaxExtension(Documents d, string table) : base(d, table, null, "DocEntry") { }
        public string CityB { get => S("CityB"); set => Put("CityB", value); }
        public string CountryB { get => S("CountryB"); set => Put("CountryB", value); }
    }
}
