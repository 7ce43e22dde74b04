// Stand-in for the ERP's data API (SAPbobsCOM): journal entries (OJDT/JDT1) and journal vouchers, whose entries
// wait in OBTF/BTF1 under one batch number.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace SAPbobsCOM
{
    public class JournalEntries : BusinessObject
    {
        static readonly Dictionary<string, TransTypesEnum> Origins = new Dictionary<string, TransTypesEnum>
        {
            { "-2", TransTypesEnum.ttOpeningBalance }, { "-3", TransTypesEnum.ttClosingBalance }, { "13", TransTypesEnum.ttARInvoice },
            { "14", TransTypesEnum.ttARCredItnote }, { "15", TransTypesEnum.ttDelivery }, { "16", TransTypesEnum.ttReturn },
            { "18", TransTypesEnum.ttAPInvoice }, { "19", TransTypesEnum.ttAPCreditNote }, { "20", TransTypesEnum.ttPurchaseDeliveryNote },
            { "21", TransTypesEnum.ttPurchaseReturn }, { "24", TransTypesEnum.ttReceipt }, { "25", TransTypesEnum.ttDeposit },
            { "30", TransTypesEnum.ttJournalEntry }, { "46", TransTypesEnum.ttVendorPayment }, { "203", TransTypesEnum.ttDownPayment },
            { "204", TransTypesEnum.ttPurchaseDownPayment },
        };
        // XML element (property) names of a voucher's entries and lines, and their columns.
        internal static readonly Dictionary<string, string> XmlColumns = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { "ReferenceDate", "RefDate" }, { "DueDate", "DueDate" }, { "TaxDate", "TaxDate" }, { "VatDate", "VatDate" }, { "Series", "Series" },
            { "Memo", "Memo" }, { "AccountCode", "Account" }, { "ShortName", "ShortName" }, { "Credit", "Credit" }, { "Debit", "Debit" },
            { "LineMemo", "LineMemo" }, { "ProjectCode", "Project" }, { "Reference1", "Ref1" }, { "CostingCode", "ProfitCode" },
            { "CostingCode2", "OcrCode2" }, { "CostingCode3", "OcrCode3" }, { "CostingCode4", "OcrCode4" }, { "CostingCode5", "OcrCode5" }, { "BPLID", "BPLId" },
        };

        internal JournalVouchers Voucher;

        internal JournalEntries(Company c, string table = "OJDT", string lines = "JDT1") : base(c, table, "TransId")
        {
            Lines = new JournalEntries_Lines(this, lines);
        }

        public int JdtNum => I("TransId");
        public int Number => I("Number");
        public int Series { get => I("Series"); set => Put("Series", value); }
        public DateTime ReferenceDate { get => D("RefDate"); set => Put("RefDate", value); }
        public DateTime TaxDate { get => D("TaxDate"); set => Put("TaxDate", value); }
        public DateTime DueDate { get => D("DueDate"); set => Put("DueDate", value); }
        public DateTime VatDate { get => D("VatDate"); set => Put("VatDate", value); }
        public string Memo { get => S("Memo"); set => Put("Memo", value); }
        public string Reference { get => S("Ref1"); set => Put("Ref1", value); }
        /// <summary>
        /// The flag is only stored here: the stub adds no tax lines. The DI API, when AutoVAT is
        /// tYES, computes the VAT lines from each line's VatGroup.
        /// </summary>
        public BoYesNoEnum AutoVAT { get => YN("AutoVAT"); set => PutYN("AutoVAT", value); }
        /// <summary>
        /// Only the TransType codes in Origins are mapped, and any other code gives
        /// ttAllTransactions. The DI API reports the entry's own origin type for every transaction
        /// type, such as goods issues or inventory transfers.
        /// </summary>
        public TransTypesEnum OriginalJournal => Origins.TryGetValue(S("TransType"), out var t) ? t : TransTypesEnum.ttAllTransactions;
        public int Original => I("CreatedBy");
        public JournalEntries_Lines Lines { get; }

        internal override void Numbering()
        {
            Put("TransId", Db.NextNumber(Table, "TransId"));
            Put("Number", Db.NextNumber(Table, "Number"));
            if (S("TransType") == "") Put("TransType", "30");
            if (S("ObjType") == "") Put("ObjType", "30");
            if (S("BaseRef") == "") Put("BaseRef", Raw("Number").ToString());
            foreach (var d in new[] { "TaxDate", "DueDate", "VatDate" }) if (Raw(d) == null) Put(d, Raw("RefDate"));
        }

        /// <summary>Posts the entry; inside a journal voucher it joins the voucher's batch instead.</summary>
        public override int Add()
        {
            if (Voucher == null) return base.Add();
            Voucher.Keep(this);
            return 0;
        }
    }

    public class JournalEntries_Lines : LineSet
    {
        internal JournalEntries_Lines(JournalEntries je, string table) : base(je, table, "Line_ID", "TransId") { }
        public string AccountCode { get => S("Account"); set => Put("Account", value); }
        public string ShortName { get => S("ShortName"); set => Put("ShortName", value); }
        public double Debit { get => N("Debit"); set => Put("Debit", value); }
        public double Credit { get => N("Credit"); set => Put("Credit", value); }
        public string LineMemo { get => S("LineMemo"); set => Put("LineMemo", value); }
        public string VatGroup { get => S("VatGroup"); set => Put("VatGroup", value); }

        internal override void Fill(BusinessObject parent, Row r)
        {
            foreach (var c in new[] { "RefDate", "TaxDate", "DueDate", "TransType", "BatchNum" })
                if (!r.ContainsKey(c) || r[c] == null) r[c] = parent.Raw(c);
            if (!r.ContainsKey("ShortName") || r["ShortName"] == null || (string)r["ShortName"] == "") r["ShortName"] = r.TryGetValue("Account", out var a) ? a : null;
            foreach (var c in new[] { "Debit", "Credit" }) if (!r.ContainsKey(c) || r[c] == null) r[c] = 0d;
        }
    }

    /// <summary>A batch of journal entries kept for posting later: each JournalEntries.Add joins it, Add stores them.</summary>
    public class JournalVouchers
    {
        /// <summary>The tables of a voucher's entries and lines, by the journal entry table whose user fields they share.</summary>
        internal static readonly Dictionary<string, string> Twins = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase) { { "OJDT", "OBTF" }, { "JDT1", "BTF1" } };

        readonly Company company;
        readonly List<JournalEntries> entries = new List<JournalEntries>();
        internal JournalVouchers(Company c) { company = c; JournalEntries = NewEntry(); }

        public JournalEntries JournalEntries { get; private set; }

        JournalEntries NewEntry() => new JournalEntries(company, "OBTF", "BTF1") { Voucher = this };

        internal void Keep(JournalEntries je) { entries.Add(je); JournalEntries = NewEntry(); }

        public int Add()
        {
            var db = company.Db;
            int batch = db.NextNumber("OBTF", "BatchNum");
            foreach (var je in entries)
            {
                je.Voucher = null;
                je.Put("BatchNum", batch);
                je.Put("BtfStatus", "O");
                je.Put("TransType", "30");
                int rc = je.Add();
                if (rc != 0) return rc;
            }
            entries.Clear();
            company.NewObjectKey = batch.ToString();
            return 0;
        }

        /// <summary>Fills the voucher from a BO element: JournalEntries rows and JournalEntries_Lines rows joined by ExposedTransNumber.</summary>
        internal void ReadXml(XElement bo)
        {
            var byNumber = new Dictionary<string, JournalEntries>();
            foreach (var row in bo.Element("JournalEntries")?.Elements("row") ?? Enumerable.Empty<XElement>())
            {
                var je = NewEntry();
                Fill(je, je.Table, row);
                byNumber[row.Element("ExposedTransNumber")?.Value ?? ""] = je;
                entries.Add(je);
            }
            foreach (var row in bo.Element("JournalEntries_Lines")?.Elements("row") ?? Enumerable.Empty<XElement>())
            {
                var je = byNumber[row.Element("ExposedTransNumber")?.Value ?? ""];
                if (je.Lines.rows.Count > 1 || je.Lines.rows[0].Count > 0) je.Lines.Add();
                Fill(je.Lines, je.Lines.Table, row);
            }
        }

        void Fill(RowAccess target, string table, XElement row)
        {
            foreach (var e in row.Elements())
            {
                // Only elements named in XmlColumns and user fields starting with "U_" are read.
                // Any other property in the XML, such as a currency or contra account, is skipped
                // silently here, whereas the DI API would set it on the entry or line.
                if (!JournalEntries.XmlColumns.TryGetValue(e.Name.LocalName, out var col) && !e.Name.LocalName.StartsWith("U_")) continue;
                col = col ?? e.Name.LocalName;
                var kind = company.Db.ColumnKind(table, col);
                target.Put(col, e.Value == "" ? null : kind == 'D' ? (object)Db.ParseDate(e.Value) : kind == 'N' ? (object)double.Parse(e.Value, CultureInfo.InvariantCulture) : kind == 'I' ? (object)int.Parse(e.Value) : e.Value);
            }
        }
    }
}
