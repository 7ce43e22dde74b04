-- BRABENEX_SP_Ring_DI_VerificaPlafond (SQL Server): checks a document against its partner's declaration of intent, once its amount is
-- allocated (BRABENEX_SP_Ring_DI_AllocaImporto): the transaction notification runs the same check.
-- Parameters: object type (13 A/R invoice, 18 A/P invoice; others give no rows), DocEntry.
-- Result: a row "error", "error_message" when the invoice has lines under a declaration-of-intent VAT code, the setting
-- COBLFTDI blocks such invoices, and its declaration in force is missing or consumed beyond its amount, unless the
-- document's user suspended the block for the partner (@BRABENEX_SBLOCUTENTE.U_CodiceBpDi); otherwise no rows.
-- Run by DbUpgradeToVs1049, the first creation.
CREATE PROCEDURE BRABENEX_SP_Ring_DI_VerificaPlafond
    @ObjType NVARCHAR(30),
    @DocEntry INTEGER
AS
BEGIN
    SET NOCOUNT ON;
    SELECT DISTINCT 10003 AS "error", CONCAT('Plafond della dichiarazione d''intento superato o dichiarazione assente per il BP ', R."CardCode") AS "error_message"
    FROM (SELECT H."UserSign", H."CardCode", H."DocDate", L."VatGroup" FROM "OINV" H INNER JOIN "INV1" L ON L."DocEntry" = H."DocEntry"
            WHERE @ObjType = '13' AND H."DocEntry" = @DocEntry
        UNION ALL SELECT H."UserSign", H."CardCode", H."DocDate", L."VatGroup" FROM "OPCH" H INNER JOIN "PCH1" L ON L."DocEntry" = H."DocEntry"
            WHERE @ObjType = '18' AND H."DocEntry" = @DocEntry) R INNER JOIN "OVTG" V ON V."Code" = R."VatGroup" AND V."U_BRABENEX_PlafondDI" = 'Y'
    INNER JOIN "@BRABENEX_RINGPARAMS" P ON P."Code" = 'COBLFTDI' AND CAST(P."U_ValoreStringa" AS NVARCHAR(10)) = 'S'
    WHERE NOT EXISTS (SELECT 1 FROM "@BRABENEX_DICHINTBP" D
        WHERE D."U_CodiceBP" = R."CardCode" AND D."U_Dich_Anno" = YEAR(R."DocDate") AND D."U_Dich_Data" <= R."DocDate"
        AND NOT EXISTS (SELECT 1 FROM "@BRABENEX_DICHINTBP" X
            WHERE X."U_CodiceBP" = R."CardCode" AND X."U_Dich_Anno" = YEAR(R."DocDate") AND X."U_Dich_Data" <= R."DocDate"
            AND (X."U_Dich_Data" > D."U_Dich_Data" OR (X."U_Dich_Data" = D."U_Dich_Data" AND X."Code" > D."Code")))
        AND D."U_ImportoConsumato" <= D."U_Dati_ImportoFinoA")
    AND NOT EXISTS (SELECT 1 FROM "@BRABENEX_SBLOCUTENTE" U WHERE U."U_IdUtente" = R."UserSign" AND U."U_CodiceBpDi" = R."CardCode");
END
