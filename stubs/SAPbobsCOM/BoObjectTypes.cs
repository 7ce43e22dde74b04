// Stand-in for the ERP's data API (SAPbobsCOM): the object-type enumeration, with the host's own numbers,
// since the add-on stores them in its tables.
namespace SAPbobsCOM
{
    public enum BoObjectTypes
    {
        oInvoices = 13,
        oCreditNotes = 14,
        oPurchaseInvoices = 18,
        oPurchaseCreditNotes = 19,
        oJournalEntries = 30,
    }
}
