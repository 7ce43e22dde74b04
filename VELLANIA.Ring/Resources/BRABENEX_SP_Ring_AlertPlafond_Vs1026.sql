-- BRABENEX_SP_Ring_AlertPlafond (SQL Server): the query of the ERP alert "Alert plafond" (user query added by DbUpgradeToVs1026).
-- No parameters: it reads the settings of the plafond screen (@BRABENEX_RINGPARAMS: PLPLAINI initial plafond, PLALDTIN and
-- PLALDTFI the period, unbounded where empty, PLALPESO the threshold %, PLALIMOF the open supplier orders).
-- Result: one row (initial, used, open orders, remaining, % used) when the plafond used in the period (VAT lines of the
-- plafond VAT groups, OVTG.U_BRABENEX_Plafond, as the plafond summary sums them) plus the open orders reaches the
-- threshold; no rows otherwise, so the alert fires only then.
-- Run by DbUpgradeToVs1026, the only version.
CREATE PROCEDURE BRABENEX_SP_Ring_AlertPlafond
AS
BEGIN
    SET NOCOUNT ON;
    SELECT A."PlafondIniziale", A."PlafondUtilizzato", A."OrdiniFornitoreAperti",
        A."PlafondIniziale" - A."PlafondUtilizzato" - A."OrdiniFornitoreAperti" AS "PlafondResiduo",
        (A."PlafondUtilizzato" + A."OrdiniFornitoreAperti") * 100 / A."PlafondIniziale" AS "PercentualeUtilizzo"
    FROM (SELECT P."U_ValoreDecimale" AS "PlafondIniziale",
            COALESCE((SELECT SUM(CASE T0."CANCELED" WHEN 'C' THEN -1 ELSE 1 END * CASE T0."CrditDebit" WHEN 'C' THEN -1 ELSE 1 END * T0."BaseSum")
                FROM "B1_VatView" T0 INNER JOIN "OVTG" T1 ON T0."Code" = T1."Code"
                WHERE T1."U_BRABENEX_Plafond" = 'Y'
                AND (T0."Isdeferred" = 'N' OR (T0."Isdeferred" = 'Y' AND T0."SrcObjType" IN ('13', '18', '203', '204', '14', '19')))
                AND T0."DocDate" >= COALESCE((SELECT I."U_ValoreData" FROM "@BRABENEX_RINGPARAMS" I WHERE I."Code" = 'PLALDTIN'), T0."DocDate")
                AND T0."DocDate" <= COALESCE((SELECT F."U_ValoreData" FROM "@BRABENEX_RINGPARAMS" F WHERE F."Code" = 'PLALDTFI'), T0."DocDate")), 0) AS "PlafondUtilizzato",
            COALESCE((SELECT O."U_ValoreDecimale" FROM "@BRABENEX_RINGPARAMS" O WHERE O."Code" = 'PLALIMOF'), 0) AS "OrdiniFornitoreAperti",
            COALESCE((SELECT S."U_ValoreIntero" FROM "@BRABENEX_RINGPARAMS" S WHERE S."Code" = 'PLALPESO'), 0) AS "Soglia"
        FROM "@BRABENEX_RINGPARAMS" P WHERE P."Code" = 'PLPLAINI') A
    WHERE A."PlafondIniziale" > 0 AND (A."PlafondUtilizzato" + A."OrdiniFornitoreAperti") * 100 >= A."PlafondIniziale" * A."Soglia";
END
