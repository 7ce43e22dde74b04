-- BRABENEX_SP_Ring_DI_AllocaImporto (HANA): allocates a document's amount to its partner's declaration of intent in force at the
-- document's date (that year's declaration with the latest date not after it), as the transaction notification does.
-- Parameters: object type (13 A/R invoice, 14 A/R credit note, 18 A/P invoice, 19 A/P credit note; others change nothing),
-- transaction type (A add: the amount is added; C cancel: it is taken back; others change nothing), DocEntry (as text,
-- the key value the notification hands on).
-- The amount: the lines under a declaration-of-intent VAT code, credit notes negative.
-- Run by DbUpgradeToVs1048, the first creation.
CREATE PROCEDURE BRABENEX_SP_Ring_DI_AllocaImporto (
    IN ObjType NVARCHAR(30),
    IN TransactionType NCHAR(1),
    IN DocEntry NVARCHAR(255))
LANGUAGE SQLSCRIPT AS
BEGIN
    UPDATE "@BRABENEX_DICHINTBP"
    SET "U_ImportoConsumato" = COALESCE("U_ImportoConsumato", 0) + CASE WHEN :TransactionType = 'C' THEN -1 ELSE 1 END
        * (SELECT COALESCE(SUM(P."Importo"), 0) FROM (SELECT 'C' AS "CardType", H."CardCode", H."DocDate", L."LineTotal" AS "Importo"
                FROM "OINV" H INNER JOIN "INV1" L ON L."DocEntry" = H."DocEntry" INNER JOIN "OVTG" V ON V."Code" = L."VatGroup"
                WHERE V."U_BRABENEX_PlafondDI" = 'Y' AND :ObjType = '13' AND CAST(H."DocEntry" AS NVARCHAR(20)) = :DocEntry AND (H."CANCELED" = 'N' OR :TransactionType = 'C')
            UNION ALL SELECT 'C' AS "CardType", H."CardCode", H."DocDate", -L."LineTotal" AS "Importo"
                FROM "ORIN" H INNER JOIN "RIN1" L ON L."DocEntry" = H."DocEntry" INNER JOIN "OVTG" V ON V."Code" = L."VatGroup"
                WHERE V."U_BRABENEX_PlafondDI" = 'Y' AND :ObjType = '14' AND CAST(H."DocEntry" AS NVARCHAR(20)) = :DocEntry AND (H."CANCELED" = 'N' OR :TransactionType = 'C')
            UNION ALL SELECT 'S' AS "CardType", H."CardCode", H."DocDate", L."LineTotal" AS "Importo"
                FROM "OPCH" H INNER JOIN "PCH1" L ON L."DocEntry" = H."DocEntry" INNER JOIN "OVTG" V ON V."Code" = L."VatGroup"
                WHERE V."U_BRABENEX_PlafondDI" = 'Y' AND :ObjType = '18' AND CAST(H."DocEntry" AS NVARCHAR(20)) = :DocEntry AND (H."CANCELED" = 'N' OR :TransactionType = 'C')
            UNION ALL SELECT 'S' AS "CardType", H."CardCode", H."DocDate", -L."LineTotal" AS "Importo"
                FROM "ORPC" H INNER JOIN "RPC1" L ON L."DocEntry" = H."DocEntry" INNER JOIN "OVTG" V ON V."Code" = L."VatGroup"
                WHERE V."U_BRABENEX_PlafondDI" = 'Y' AND :ObjType = '19' AND CAST(H."DocEntry" AS NVARCHAR(20)) = :DocEntry AND (H."CANCELED" = 'N' OR :TransactionType = 'C')) P)
    WHERE :TransactionType IN ('A', 'C') AND EXISTS (SELECT 1 FROM (SELECT "CardCode", "DocDate" FROM "OINV" WHERE :ObjType = '13' AND CAST("DocEntry" AS NVARCHAR(20)) = :DocEntry
                UNION ALL SELECT "CardCode", "DocDate" FROM "ORIN" WHERE :ObjType = '14' AND CAST("DocEntry" AS NVARCHAR(20)) = :DocEntry
                UNION ALL SELECT "CardCode", "DocDate" FROM "OPCH" WHERE :ObjType = '18' AND CAST("DocEntry" AS NVARCHAR(20)) = :DocEntry
                UNION ALL SELECT "CardCode", "DocDate" FROM "ORPC" WHERE :ObjType = '19' AND CAST("DocEntry" AS NVARCHAR(20)) = :DocEntry) H
        WHERE "@BRABENEX_DICHINTBP"."U_CodiceBP" = H."CardCode" AND "@BRABENEX_DICHINTBP"."U_Dich_Anno" = YEAR(H."DocDate") AND "@BRABENEX_DICHINTBP"."U_Dich_Data" <= H."DocDate"
        AND NOT EXISTS (SELECT 1 FROM "@BRABENEX_DICHINTBP" X
            WHERE X."U_CodiceBP" = H."CardCode" AND X."U_Dich_Anno" = YEAR(H."DocDate") AND X."U_Dich_Data" <= H."DocDate"
            AND (X."U_Dich_Data" > "@BRABENEX_DICHINTBP"."U_Dich_Data" OR (X."U_Dich_Data" = "@BRABENEX_DICHINTBP"."U_Dich_Data" AND X."Code" > "@BRABENEX_DICHINTBP"."Code"))));
END
