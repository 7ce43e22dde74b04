-- The ERP's own rows of a new company database for the stand-in host (bash scripts/start): the company, its two users
-- (manager, a superuser, and utente, who is not one), the activity type every company has (-1, General) and its 64 business partner properties. The start adds the accounting period of this year and the backup
-- the add-on's DB upgrade asks for (one statement a line).
INSERT INTO OADM (CompnyName, CompnyAddr, Country, TaxIdNum, TaxIdNum2, MainCurncy, SysCurrncy, DecSep, ThousSep, SumDec, PriceDec, RateDec, QtyDec, PercentDec, DateSep, Version) VALUES ('Azienda dimostrativa Srl', 'Via Roma 1, Milano', 'IT', '01234567890', '01234567890', 'EUR', 'EUR', ',', '.', 2, 2, 4, 2, 2, '/', 1000190)
INSERT INTO OUSR (USERID, USER_CODE, U_NAME, SUPERUSER, GROUPS, Locked) VALUES (1, 'manager', 'Manager', 'Y', 0, 'N'), (2, 'utente', 'Utente', 'N', 0, 'N')
INSERT INTO OCLT (Code, Name) VALUES (-1, 'Generale')
INSERT INTO OCQG (GroupCode, GroupName) WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 64) SELECT i, 'Proprietà business partner ' || i FROM n
