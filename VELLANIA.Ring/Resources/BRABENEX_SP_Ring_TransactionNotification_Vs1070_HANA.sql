-- BRABENEX_SP_Ring_TransactionNotification (HANA): the add-on's checks of a transaction, for the ERP's SBO_SP_TransactionNotification.
-- Parameters: the ERP's own (object type, transaction type A/U/D/C/L, number of key columns, key column names, key
-- values: the DocEntry of a document, the TransId of a journal entry; compared as text, so other objects' keys pass).
-- Result: one row per error found, "error" (code) and "error_message", lowest code first; no rows: nothing to refuse.
-- The hook takes the first row as its @error/@error_message (SQL Server: INSERT INTO a table variable EXEC this).
-- Checks: a line's VAT code blocked for the series of its document or journal entry (@BRABENEX_BLOCIVASER, add and
-- update); an A/P invoice or credit note of a series in the locked series group (settings COPNSRGR, COPNGRUP), unless
-- the user has a temporary unlock of that series (@BRABENEX_SBLOCUTENTE).
-- Declarations of intent: on add (and cancellation) the document's amount is first allocated to the partner's declaration
-- (BRABENEX_SP_Ring_DI_AllocaImporto); then an invoice with declaration-of-intent VAT codes is refused when the setting
-- COBLFTDI blocks it and its declaration in force is missing or over its amount, unless the user suspended the block
-- for that partner (@BRABENEX_SBLOCUTENTE.U_CodiceBpDi). The same check stands alone as BRABENEX_SP_Ring_DI_VerificaPlafond.
-- Accruals: an A/P invoice or journal entry line on an account that requires it (OACT.U_RING_RR_RichIns) must carry the
-- accrual period (U_BRABENEX_RatDataIni/RatDataFin) when the setting RRBLCRSI blocks documents without it.
-- Run by DbUpgradeToVs1070 after DROP PROCEDURE. Nothing in this step says what changed: the body is the one of the version before.
CREATE PROCEDURE BRABENEX_SP_Ring_TransactionNotification (
    IN object_type NVARCHAR(30),
    IN transaction_type NCHAR(1),
    IN num_of_cols_in_key INTEGER,
    IN list_of_key_cols_tab_del NVARCHAR(255),
    IN list_of_cols_val_tab_del NVARCHAR(255))
LANGUAGE SQLSCRIPT AS
BEGIN
    CALL BRABENEX_SP_Ring_DI_AllocaImporto(:object_type, :transaction_type, :list_of_cols_val_tab_del);
    WITH R AS (
        SELECT H."Series", H."UserSign", H."CardCode", H."DocDate", L."VatGroup", L."AcctCode" AS "Account", NULL AS "RatDataIni", NULL AS "RatDataFin"
        FROM "OINV" H INNER JOIN "INV1" L ON L."DocEntry" = H."DocEntry"
        WHERE :object_type = '13' AND CAST(H."DocEntry" AS NVARCHAR(20)) = :list_of_cols_val_tab_del
        UNION ALL SELECT H."Series", H."UserSign", H."CardCode", H."DocDate", L."VatGroup", L."AcctCode" AS "Account", NULL, NULL
        FROM "ORIN" H INNER JOIN "RIN1" L ON L."DocEntry" = H."DocEntry"
        WHERE :object_type = '14' AND CAST(H."DocEntry" AS NVARCHAR(20)) = :list_of_cols_val_tab_del
        UNION ALL SELECT H."Series", H."UserSign", H."CardCode", H."DocDate", L."VatGroup", L."AcctCode" AS "Account", L."U_BRABENEX_RatDataIni" AS "RatDataIni", L."U_BRABENEX_RatDataFin" AS "RatDataFin"
        FROM "OPCH" H INNER JOIN "PCH1" L ON L."DocEntry" = H."DocEntry"
        WHERE :object_type = '18' AND CAST(H."DocEntry" AS NVARCHAR(20)) = :list_of_cols_val_tab_del
        UNION ALL SELECT H."Series", H."UserSign", H."CardCode", H."DocDate", L."VatGroup", L."AcctCode" AS "Account", NULL, NULL
        FROM "ORPC" H INNER JOIN "RPC1" L ON L."DocEntry" = H."DocEntry"
        WHERE :object_type = '19' AND CAST(H."DocEntry" AS NVARCHAR(20)) = :list_of_cols_val_tab_del
        UNION ALL SELECT H."Series", H."UserSign", NULL, H."RefDate", L."VatGroup", L."Account", L."U_BRABENEX_RatDataIni", L."U_BRABENEX_RatDataFin"
        FROM "OJDT" H INNER JOIN "JDT1" L ON L."TransId" = H."TransId"
        WHERE :object_type = '30' AND CAST(H."TransId" AS NVARCHAR(20)) = :list_of_cols_val_tab_del)
    SELECT DISTINCT E."error", E."error_message" FROM (
        SELECT 10001 AS "error", CONCAT('Codice IVA bloccato per la serie di numerazione: ', R."VatGroup") AS "error_message"
        FROM R INNER JOIN "@BRABENEX_BLOCIVASER" B ON B."U_Series" = R."Series" AND B."U_CodiceIva" = R."VatGroup"
        WHERE :transaction_type IN ('A', 'U')
        UNION ALL
        SELECT 10002, 'Serie di numerazione bloccata: la registrazione richiede lo sblocco temporaneo della serie.'
        FROM R INNER JOIN "NNM1" S ON S."Series" = R."Series"
        INNER JOIN "@BRABENEX_RINGPARAMS" P ON P."Code" = 'COPNSRGR' AND CAST(P."U_ValoreStringa" AS NVARCHAR(10)) = 'S'
        INNER JOIN "@BRABENEX_RINGPARAMS" G ON G."Code" = 'COPNGRUP' AND S."GroupCode" = CAST(G."U_ValoreIntero" AS NVARCHAR(10))
        WHERE :object_type IN ('18', '19') AND :transaction_type = 'A'
        AND NOT EXISTS (SELECT 1 FROM "@BRABENEX_SBLOCUTENTE" U WHERE U."U_IdUtente" = R."UserSign" AND U."U_IdSerie" = R."Series")
        UNION ALL
        SELECT 10003 AS "error", CONCAT('Plafond della dichiarazione d''intento superato o dichiarazione assente per il BP ', R."CardCode") AS "error_message"
        FROM R INNER JOIN "OVTG" V ON V."Code" = R."VatGroup" AND V."U_BRABENEX_PlafondDI" = 'Y'
        INNER JOIN "@BRABENEX_RINGPARAMS" P ON P."Code" = 'COBLFTDI' AND CAST(P."U_ValoreStringa" AS NVARCHAR(10)) = 'S'
        WHERE :object_type IN ('13', '18') AND :transaction_type = 'A'
        AND NOT EXISTS (SELECT 1 FROM "@BRABENEX_DICHINTBP" D
            WHERE D."U_CodiceBP" = R."CardCode" AND D."U_Dich_Anno" = YEAR(R."DocDate") AND D."U_Dich_Data" <= R."DocDate"
            AND NOT EXISTS (SELECT 1 FROM "@BRABENEX_DICHINTBP" X
                WHERE X."U_CodiceBP" = R."CardCode" AND X."U_Dich_Anno" = YEAR(R."DocDate") AND X."U_Dich_Data" <= R."DocDate"
                AND (X."U_Dich_Data" > D."U_Dich_Data" OR (X."U_Dich_Data" = D."U_Dich_Data" AND X."Code" > D."Code")))
            AND D."U_ImportoConsumato" <= D."U_Dati_ImportoFinoA")
        AND NOT EXISTS (SELECT 1 FROM "@BRABENEX_SBLOCUTENTE" U WHERE U."U_IdUtente" = R."UserSign" AND U."U_CodiceBpDi" = R."CardCode")
        UNION ALL
        SELECT 10004, CONCAT(CONCAT('Il conto co.ge. ', R."Account"), ' richiede l''inserimento del periodo di competenza dei ratei/risconti.')
        FROM R INNER JOIN "OACT" A ON A."AcctCode" = R."Account" AND A."U_RING_RR_RichIns" = 'Y'
        INNER JOIN "@BRABENEX_RINGPARAMS" P ON P."Code" = 'RRBLCRSI' AND CAST(P."U_ValoreStringa" AS NVARCHAR(10)) = 'S'
        WHERE :object_type IN ('18', '30') AND :transaction_type = 'A' AND (R."RatDataIni" IS NULL OR R."RatDataFin" IS NULL)) E
    ORDER BY E."error";
END
