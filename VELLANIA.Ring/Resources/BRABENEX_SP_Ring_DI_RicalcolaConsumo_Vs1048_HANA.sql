-- BRABENEX_SP_Ring_DI_RicalcolaConsumo (HANA): recomputes the consumed amount of a partner's declarations of intent of one year
-- (DichiarazioneIntentoBPDM.RicalcolaConsumo, when new declarations are saved).
-- Parameters: partner code, year, card type (C customer: A/R invoices less A/R credit notes; S supplier: A/P invoices
-- less A/P credit notes), and an output the callers leave unread (EXEC passes NULL, CALL passes ?), left empty here.
-- Each declaration gets the lines under a declaration-of-intent VAT code (OVTG.U_BRABENEX_PlafondDI) of the documents
-- of its year dated from its date until the next declaration's, cancelled documents left out; U_ConsumoCalcolato = 1.
-- Run by DbUpgradeToVs1048, the first creation.
CREATE PROCEDURE BRABENEX_SP_Ring_DI_RicalcolaConsumo (
    IN CardCode NVARCHAR(15),
    IN Anno INTEGER,
    IN CardType NVARCHAR(1),
    OUT Esito NVARCHAR(254))
LANGUAGE SQLSCRIPT AS
BEGIN
    UPDATE "@BRABENEX_DICHINTBP"
    SET "U_ImportoConsumato" = COALESCE((SELECT SUM(P."Importo") FROM (SELECT 'C' AS "CardType", H."CardCode", H."DocDate", L."LineTotal" AS "Importo"
                FROM "OINV" H INNER JOIN "INV1" L ON L."DocEntry" = H."DocEntry" INNER JOIN "OVTG" V ON V."Code" = L."VatGroup"
                WHERE V."U_BRABENEX_PlafondDI" = 'Y' AND H."CardCode" = :CardCode AND YEAR(H."DocDate") = :Anno AND H."CANCELED" = 'N'
            UNION ALL SELECT 'C' AS "CardType", H."CardCode", H."DocDate", -L."LineTotal" AS "Importo"
                FROM "ORIN" H INNER JOIN "RIN1" L ON L."DocEntry" = H."DocEntry" INNER JOIN "OVTG" V ON V."Code" = L."VatGroup"
                WHERE V."U_BRABENEX_PlafondDI" = 'Y' AND H."CardCode" = :CardCode AND YEAR(H."DocDate") = :Anno AND H."CANCELED" = 'N'
            UNION ALL SELECT 'S' AS "CardType", H."CardCode", H."DocDate", L."LineTotal" AS "Importo"
                FROM "OPCH" H INNER JOIN "PCH1" L ON L."DocEntry" = H."DocEntry" INNER JOIN "OVTG" V ON V."Code" = L."VatGroup"
                WHERE V."U_BRABENEX_PlafondDI" = 'Y' AND H."CardCode" = :CardCode AND YEAR(H."DocDate") = :Anno AND H."CANCELED" = 'N'
            UNION ALL SELECT 'S' AS "CardType", H."CardCode", H."DocDate", -L."LineTotal" AS "Importo"
                FROM "ORPC" H INNER JOIN "RPC1" L ON L."DocEntry" = H."DocEntry" INNER JOIN "OVTG" V ON V."Code" = L."VatGroup"
                WHERE V."U_BRABENEX_PlafondDI" = 'Y' AND H."CardCode" = :CardCode AND YEAR(H."DocDate") = :Anno AND H."CANCELED" = 'N') P
            WHERE P."CardType" = :CardType AND "@BRABENEX_DICHINTBP"."U_Dich_Data" <= P."DocDate"
        AND NOT EXISTS (SELECT 1 FROM "@BRABENEX_DICHINTBP" X
            WHERE X."U_CodiceBP" = P."CardCode" AND X."U_Dich_Anno" = YEAR(P."DocDate") AND X."U_Dich_Data" <= P."DocDate"
            AND (X."U_Dich_Data" > "@BRABENEX_DICHINTBP"."U_Dich_Data" OR (X."U_Dich_Data" = "@BRABENEX_DICHINTBP"."U_Dich_Data" AND X."Code" > "@BRABENEX_DICHINTBP"."Code")))), 0),
        "U_ConsumoCalcolato" = 1
    WHERE "U_CodiceBP" = :CardCode AND "U_Dich_Anno" = :Anno;
END
