-- BRABENEX_SP_Ring_TransactionNotification (SQL Server): the add-on's checks of a transaction, for the ERP's SBO_SP_TransactionNotification.
-- Parameters: the ERP's own (object type, transaction type A/U/D/C/L, number of key columns, key column names, key
-- values: the DocEntry of a document, the TransId of a journal entry; compared as text, so other objects' keys pass).
-- Result: one row per error found, "error" (code) and "error_message", lowest code first; no rows: nothing to refuse.
-- The hook takes the first row as its @error/@error_message (SQL Server: INSERT INTO a table variable EXEC this).
-- Checks: a line's VAT code blocked for the series of its document or journal entry (@BRABENEX_BLOCIVASER, add and update).
-- Run by DbUpgradeToVs1019 when no object of that name exists.
CREATE PROCEDURE BRABENEX_SP_Ring_TransactionNotification
    @object_type NVARCHAR(30),
    @transaction_type NCHAR(1),
    @num_of_cols_in_key INTEGER,
    @list_of_key_cols_tab_del NVARCHAR(255),
    @list_of_cols_val_tab_del NVARCHAR(255)
AS
BEGIN
    SET NOCOUNT ON;
    WITH R AS (
        SELECT H."Series", H."UserSign", H."CardCode", H."DocDate", L."VatGroup", L."AcctCode" AS "Account"
        FROM "OINV" H INNER JOIN "INV1" L ON L."DocEntry" = H."DocEntry"
        WHERE @object_type = '13' AND CAST(H."DocEntry" AS NVARCHAR(20)) = @list_of_cols_val_tab_del
        UNION ALL SELECT H."Series", H."UserSign", H."CardCode", H."DocDate", L."VatGroup", L."AcctCode" AS "Account"
        FROM "ORIN" H INNER JOIN "RIN1" L ON L."DocEntry" = H."DocEntry"
        WHERE @object_type = '14' AND CAST(H."DocEntry" AS NVARCHAR(20)) = @list_of_cols_val_tab_del
        UNION ALL SELECT H."Series", H."UserSign", H."CardCode", H."DocDate", L."VatGroup", L."AcctCode" AS "Account"
        FROM "OPCH" H INNER JOIN "PCH1" L ON L."DocEntry" = H."DocEntry"
        WHERE @object_type = '18' AND CAST(H."DocEntry" AS NVARCHAR(20)) = @list_of_cols_val_tab_del
        UNION ALL SELECT H."Series", H."UserSign", H."CardCode", H."DocDate", L."VatGroup", L."AcctCode" AS "Account"
        FROM "ORPC" H INNER JOIN "RPC1" L ON L."DocEntry" = H."DocEntry"
        WHERE @object_type = '19' AND CAST(H."DocEntry" AS NVARCHAR(20)) = @list_of_cols_val_tab_del
        UNION ALL SELECT H."Series", H."UserSign", NULL, H."RefDate", L."VatGroup", L."Account"
        FROM "OJDT" H INNER JOIN "JDT1" L ON L."TransId" = H."TransId"
        WHERE @object_type = '30' AND CAST(H."TransId" AS NVARCHAR(20)) = @list_of_cols_val_tab_del)
    SELECT DISTINCT E."error", E."error_message" FROM (
        SELECT 10001 AS "error", CONCAT('Codice IVA bloccato per la serie di numerazione: ', R."VatGroup") AS "error_message"
        FROM R INNER JOIN "@BRABENEX_BLOCIVASER" B ON B."U_Series" = R."Series" AND B."U_CodiceIva" = R."VatGroup"
        WHERE @transaction_type IN ('A', 'U')) E
    ORDER BY E."error";
END
