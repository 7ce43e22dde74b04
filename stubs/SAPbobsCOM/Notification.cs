// Stand-in for the ERP's data API (SAPbobsCOM): the ERP's transaction notification. After each add or update of a
// document or journal entry, inside its transaction, the ERP runs the company's SBO_SP_TransactionNotification with the
// object type, the transaction type (A add, U update), the number, names and values of the key columns, and refuses the
// write with the error it returns. A company set up for the add-on has that hook hand the transaction to the add-on's
// BRABENEX_SP_Ring_TransactionNotification (its DB upgrade installs it): the stand-in does the same when the company
// has that procedure; its first row (error code, message) refuses the write, which is rolled back. The new record
// takes the user who writes it (UserSign), as in the ERP.
using System;

namespace SAPbobsCOM
{
    public abstract partial class BusinessObject
    {
        const string Hook = "BRABENEX_SP_Ring_TransactionNotification";

        /// <summary>The object type the ERP hands to the notification: a document's (112 for drafts), 30 for a journal entry.</summary>
        string NotifiedType => this is Documents d ? ((int)d.type).ToString() : this is JournalEntries && Table == "OJDT" ? "30" : null;

        void Notify(string transactionType)
        {
            var type = NotifiedType;
            if (type == null || Db.Query("SELECT 1 FROM SBO_PROCEDURES WHERE Name = @p0", Hook).Rows.Count == 0) return;
            var t = Db.Run("EXEC " + Hook + " '" + type + "', '" + transactionType + "', 1, '" + Keys[0] + "', '" + Convert.ToString(Raw(Keys[0])) + "'");
            if (t != null && t.Rows.Count > 0) throw new DataApiException(Convert.ToInt32(t.Rows[0][0]), Convert.ToString(t.Rows[0][1]));
        }

        void Stamp()
        {
            if (NotifiedType != null && Db.ColumnExists(Table, "UserSign") && Convert.ToInt32(Raw("UserSign") ?? 0) == 0) Put("UserSign", Company.UserSignature);
        }
    }
}
