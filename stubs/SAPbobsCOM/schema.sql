-- Stand-in for the ERP's data API (SAPbobsCOM): the host's own tables of a new company database, with the columns the
-- add-on's SQL and the stand-in's business objects name. Types: nvarchar text, int integer, numeric amount, datetime date
-- (kept as a yyyyMMdd integer). Tests and runs seed their own rows. The tables after "-- each" are made once per name.

CREATE TABLE OADM (CompnyName nvarchar, CompnyAddr nvarchar, Country nvarchar, Phone1 nvarchar, Fax nvarchar, E_Mail nvarchar,
  TaxIdNum nvarchar, TaxIdNum2 nvarchar, TaxIdNum3 nvarchar, MainCurncy nvarchar, SysCurrncy nvarchar, DecSep nvarchar, ThousSep nvarchar,
  SumDec int, PriceDec int, RateDec int, QtyDec int, PercentDec int, DateFormat int, DateSep nvarchar, UsePaSys nvarchar,
  MltpBrnchs nvarchar, XmlPath nvarchar, SEPACredID nvarchar, Version int);
CREATE TABLE OADP (AttachPath nvarchar, PrintPath nvarchar);
CREATE TABLE OACT (AcctCode nvarchar PRIMARY KEY, AcctName nvarchar, FormatCode nvarchar, ActType nvarchar, GroupMask int,
  Postable nvarchar, FatherNum nvarchar, Levels int, LocManTran nvarchar, ActCurr nvarchar, CurrTotal numeric, Finanse nvarchar);
CREATE TABLE OCRD (CardCode nvarchar PRIMARY KEY, CardName nvarchar, CardType nvarchar, CmpPrivate nvarchar, GroupCode int,
  Address nvarchar, ZipCode nvarchar, City nvarchar, Country nvarchar, State1 nvarchar, LicTradNum nvarchar, AddID nvarchar,
  BankCode nvarchar, DflAccount nvarchar, DflIBAN nvarchar, DflSwift nvarchar, GroupNum int, PymCode nvarchar, Currency nvarchar,
  E_Mail nvarchar, Phone1 nvarchar, DebPayAcct nvarchar, frozenFor nvarchar, validFor nvarchar, PaymBlock nvarchar, PyBlckDesc int,
  QryGroup1 nvarchar, QryGroup2 nvarchar, QryGroup3 nvarchar, QryGroup4 nvarchar, QryGroup5 nvarchar, QryGroup6 nvarchar,
  QryGroup7 nvarchar, QryGroup8 nvarchar, QryGroup9 nvarchar, QryGroup10 nvarchar, QryGroup11 nvarchar, QryGroup12 nvarchar,
  QryGroup13 nvarchar, QryGroup14 nvarchar, QryGroup15 nvarchar, QryGroup16 nvarchar, QryGroup17 nvarchar, QryGroup18 nvarchar,
  QryGroup19 nvarchar, QryGroup20 nvarchar, QryGroup21 nvarchar, QryGroup22 nvarchar, QryGroup23 nvarchar, QryGroup24 nvarchar,
  QryGroup25 nvarchar, QryGroup26 nvarchar, QryGroup27 nvarchar, QryGroup28 nvarchar, QryGroup29 nvarchar, QryGroup30 nvarchar,
  QryGroup31 nvarchar, QryGroup32 nvarchar, QryGroup33 nvarchar, QryGroup34 nvarchar, QryGroup35 nvarchar, QryGroup36 nvarchar,
  QryGroup37 nvarchar, QryGroup38 nvarchar, QryGroup39 nvarchar, QryGroup40 nvarchar, QryGroup41 nvarchar, QryGroup42 nvarchar,
  QryGroup43 nvarchar, QryGroup44 nvarchar, QryGroup45 nvarchar, QryGroup46 nvarchar, QryGroup47 nvarchar, QryGroup48 nvarchar,
  QryGroup49 nvarchar, QryGroup50 nvarchar, QryGroup51 nvarchar, QryGroup52 nvarchar, QryGroup53 nvarchar, QryGroup54 nvarchar,
  QryGroup55 nvarchar, QryGroup56 nvarchar, QryGroup57 nvarchar, QryGroup58 nvarchar, QryGroup59 nvarchar, QryGroup60 nvarchar,
  QryGroup61 nvarchar, QryGroup62 nvarchar, QryGroup63 nvarchar, QryGroup64 nvarchar);
CREATE TABLE OCRB (CardCode nvarchar, LineNum int, BankCode nvarchar, Account nvarchar, IBAN nvarchar, SwiftNum nvarchar, Country nvarchar);
CREATE TABLE OCQG (GroupCode int PRIMARY KEY, GroupName nvarchar);
CREATE TABLE OCRG (GroupCode int PRIMARY KEY, GroupName nvarchar, GroupType nvarchar);
CREATE TABLE OCTG (GroupNum int PRIMARY KEY, PymntGroup nvarchar, ExtraMonth int, ExtraDays int);
CREATE TABLE OCRN (CurrCode nvarchar PRIMARY KEY, CurrName nvarchar, ISOCurrCod nvarchar);
CREATE TABLE ORTT (Currency nvarchar, RateDate datetime, Rate numeric, PRIMARY KEY (Currency, RateDate));
CREATE TABLE OCRY (Code nvarchar PRIMARY KEY, Name nvarchar);
CREATE TABLE OBPL (BPLId int PRIMARY KEY, BPLName nvarchar, Disabled nvarchar);
CREATE TABLE OPRJ (PrjCode nvarchar PRIMARY KEY, PrjName nvarchar, ValidFrom datetime, ValidTo datetime, Active nvarchar);
CREATE TABLE ODIM (DimCode int PRIMARY KEY, DimName nvarchar, DimDesc nvarchar, DimActive nvarchar);
CREATE TABLE OCIG (AbsEntry int PRIMARY KEY, Code nvarchar, Descr nvarchar);
CREATE TABLE OCUP (AbsEntry int PRIMARY KEY, Code nvarchar, Descr nvarchar);
CREATE TABLE OPYB (AbsEntry int PRIMARY KEY, PayBlock nvarchar, Descr nvarchar);
CREATE TABLE OTRC (TrnsCode nvarchar PRIMARY KEY, TrnsCodDsc nvarchar);
CREATE TABLE OPID (AbsEntry int PRIMARY KEY, Indicator nvarchar);
CREATE TABLE OFPR (AbsEntry int PRIMARY KEY, Code nvarchar, Name nvarchar, Category nvarchar, Indicator nvarchar,
  F_RefDate datetime, T_RefDate datetime, F_TaxDate datetime, T_TaxDate datetime, PeriodStat nvarchar);
CREATE TABLE OACP (AbsEntry int PRIMARY KEY, PeriodCat nvarchar, FinancYear datetime, Year int, PeriodName nvarchar, SubType nvarchar,
  F_RefDate datetime, T_RefDate datetime);
CREATE TABLE NNM1 (Series int PRIMARY KEY, ObjectCode nvarchar, SeriesName nvarchar, SeriesType nvarchar, Indicator nvarchar,
  Locked nvarchar, InitialNum int, NextNumber int, LastNum int, BeginStr nvarchar, GroupCode nvarchar, DocSubType nvarchar);
CREATE TABLE NNM3 (Series int, ObjectCode nvarchar);
CREATE TABLE ONNM (ObjectCode nvarchar PRIMARY KEY, DfltSeries int, AutoKey int);
CREATE TABLE OVTG (Code nvarchar PRIMARY KEY, Name nvarchar, Rate numeric, Category nvarchar, Inactive nvarchar, IsEC nvarchar,
  AcqstnRvrs nvarchar, SplitPaymt nvarchar, TaxCtGr nvarchar, NonDedct numeric, Account nvarchar, EqPercent numeric, AcqsTax nvarchar,
  SplitPayAc nvarchar);
CREATE TABLE VTG1 (Code nvarchar, LineNum int, EffecDate datetime, Rate numeric);
CREATE TABLE ODSC (BankCode nvarchar PRIMARY KEY, BankName nvarchar, CountryCod nvarchar, SwiftNum nvarchar);
CREATE TABLE DSC1 (AbsEntry int PRIMARY KEY, BankCode nvarchar, Account nvarchar, Branch nvarchar, IBAN nvarchar, ControlKey nvarchar,
  GLAccount nvarchar, BankKey nvarchar, SwiftNum nvarchar, Country nvarchar, AcctName nvarchar);
CREATE TABLE OPYM (PayMethCod nvarchar PRIMARY KEY, Descript nvarchar, Type nvarchar, BnkActKey int, BnkDflt nvarchar, GLAccount nvarchar,
  BankTransf nvarchar, Active nvarchar);
CREATE TABLE OBNK (AcctCode nvarchar, Sequence int, CardCode nvarchar, DueDate datetime, DebAmount numeric, CredAmnt numeric,
  Memo nvarchar, PRIMARY KEY (AcctCode, Sequence));
-- PASSWORD: the user's password, which the Service Layer stand-in checks at login (kept in clear by the stand-in);
-- INTERNAL_K: the internal key, which the stand-in keeps equal to USERID.
CREATE TABLE OUSR (USERID int PRIMARY KEY, USER_CODE nvarchar, U_NAME nvarchar, E_Mail nvarchar, SUPERUSER nvarchar, GROUPS int,
  Locked nvarchar, Branch int, Department int, PASSWORD nvarchar, INTERNAL_K int GENERATED ALWAYS AS (USERID));
CREATE TABLE USR3 (UserLink int, PermId nvarchar, Permission nvarchar, PRIMARY KEY (UserLink, PermId));
CREATE TABLE OUDG (Code nvarchar PRIMARY KEY, Name nvarchar, PaymentBP nvarchar);
CREATE TABLE OCLT (Code int PRIMARY KEY, Name nvarchar);
CREATE TABLE OCLG (ClgCode int PRIMARY KEY, CardCode nvarchar, Action nvarchar, CntctType int, AttendUser int, Details nvarchar,
  Notes nvarchar, Recontact datetime, BeginTime datetime, Closed nvarchar);
CREATE TABLE OALR (Code int PRIMARY KEY, Subject nvarchar, UserText nvarchar, UserSign int);
CREATE TABLE OAIB (AlertCode int, LineNum int, UserType int, UserCode nvarchar, NameTo nvarchar, EmailAddr nvarchar,
  SendIntrnl nvarchar, SendEmail nvarchar);
CREATE TABLE ATC1 (AbsEntry int, Line int, FileName nvarchar, trgtPath nvarchar, FileExt nvarchar);
CREATE TABLE OWTR (DocEntry int PRIMARY KEY, DocNum int, CardCode nvarchar, DocDate datetime);
CREATE TABLE OOPR (OpprId int PRIMARY KEY, CardCode nvarchar, Name nvarchar);
CREATE TABLE OWOR (DocEntry int PRIMARY KEY, DocNum int, CardCode nvarchar, ItemCode nvarchar);
CREATE TABLE OITR (ReconNum int PRIMARY KEY, ReconDate datetime, Canceled nvarchar, ReconType nvarchar);
CREATE TABLE ITR1 (ReconNum int, LineSeq int, TransId int, TransRowId int, SrcObjTyp nvarchar, SrcObjAbs int, ReconSum numeric,
  IsCredit nvarchar, ShortName nvarchar);

-- Metadata of user tables, fields, keys, objects, queries, formatted searches and the permission tree.
CREATE TABLE OUTB (TableName nvarchar PRIMARY KEY, Descr nvarchar, ObjectType int);
CREATE TABLE CUFD (TableID nvarchar, FieldID int, AliasID nvarchar, Descr nvarchar, TypeID nvarchar, EditType nvarchar, EditSize int,
  Dflt nvarchar, "NotNull" nvarchar, RTable nvarchar, PRIMARY KEY (TableID, FieldID));
CREATE TABLE UFD1 (TableID nvarchar, FieldID int, IndexID int, FldValue nvarchar, Descr nvarchar);
CREATE TABLE OUKD (TableName nvarchar, KeyId int, KeyName nvarchar, UniqueKey nvarchar, PRIMARY KEY (TableName, KeyId));
CREATE TABLE UKD1 (TableName nvarchar, KeyId int, ElementID int, ColAlias nvarchar);
CREATE TABLE OUDO (Code nvarchar PRIMARY KEY, Name nvarchar, TableName nvarchar, LogTable nvarchar, TYPE int, CanCancel nvarchar,
  CanClose nvarchar, CanDelete nvarchar, CanFind nvarchar, CanLog nvarchar);
CREATE TABLE UDO1 (Code nvarchar, SonNum int, TableName nvarchar, LogName nvarchar);
CREATE TABLE UDO2 (Code nvarchar, ColumnNumber int, ColAlias nvarchar, ColumnDesc nvarchar);
CREATE TABLE OQCN (CategoryId int PRIMARY KEY, CatName nvarchar, PermMask nvarchar);
CREATE TABLE OUQR (IntrnalKey int, QCategory int, QName nvarchar, QString nvarchar, PRIMARY KEY (IntrnalKey, QCategory));
CREATE TABLE CSHS (IndexID int PRIMARY KEY, FormID nvarchar, ItemID nvarchar, ColID nvarchar, Action int, QueryId int,
  Refresh nvarchar, FrceRfrsh nvarchar, FieldID nvarchar, ByField nvarchar);
CREATE TABLE OUPT (AbsId nvarchar PRIMARY KEY, Name nvarchar, ParentID nvarchar, Options int);
CREATE TABLE UPT1 (PermId nvarchar, LineNum int, FormType nvarchar);
-- The lines of an exchange rate differences run: the journal entry of each open item revalued, its balance, the balance in
-- foreign currency, the rate applied and the difference posted.
CREATE TABLE RTM1 (AbsEntry int, LineNum int, TransId int, Balance numeric, FrnBlnc numeric, RevalRate numeric, Delta numeric,
  PRIMARY KEY (AbsEntry, LineNum));

-- The host's views of all marketing documents and of all payments (made before their tables, which SQLite allows).
CREATE VIEW B1_MarketingDocumentsView AS SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM OINV
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM ORIN
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM ODLN
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM ORDN
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM ORDR
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM OQUT
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM OPCH
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM ORPC
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM OPDN
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM ORPD
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM OPOR
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM ODPI
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM ODPO
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM OCPI
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM OCPV
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM OCSI
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName, NumAtCard, CANCELED FROM OCSV;
CREATE VIEW B1_PaymentsView AS SELECT DocEntry, ObjType, DocNum, CardCode, CardName FROM ORCT
  UNION ALL SELECT DocEntry, ObjType, DocNum, CardCode, CardName FROM OVPM;

-- The host's view of VAT: one row for each VAT line of a journal entry (a document's posting or a manual entry), with
-- its VAT group's kind and the document's number and partner. The deductible VAT leaves out the group's non-deductible
-- percentage.
CREATE VIEW B1_VatView AS SELECT J.TransId AS AbsEntry, J.TransType AS SrcObjType, COALESCE(J.CreatedBy, J.TransId) AS SrcObjAbs,
  COALESCE(M.DocNum, J.Number) AS DocNum, L.VatGroup AS Code, G.Name, COALESCE(L.VatRate, G.Rate) AS VatPercent, G.Category,
  G.IsEC, G.AcqstnRvrs AS IsAcq, G.SplitPaymt AS IsSplitPay, L.DebCred AS CrditDebit, L.BaseSum,
  COALESCE(L.Debit, 0) + COALESCE(L.Credit, 0) AS VatSum,
  (COALESCE(L.Debit, 0) + COALESCE(L.Credit, 0)) * (100 - COALESCE(G.NonDedct, 0)) / 100 AS DeductSum,
  COALESCE(L.EquVatSum, 0) AS EqSum, 0 AS BaseSumFc, COALESCE(L.FCDebit, 0) + COALESCE(L.FCCredit, 0) AS VatSumFc,
  COALESCE(L.FCCurrency, (SELECT MainCurncy FROM OADM)) AS DocCur, COALESCE(J.DocSeries, J.Series) AS Series,
  COALESCE(M.CANCELED, 'N') AS CANCELED, M.CardName, C.LicTradNum, C.AddID, M.NumAtCard, J.RefDate AS DocDate, J.TaxDate,
  J.VatDate, COALESCE(J.DeferedTax, 'N') AS Isdeferred
  FROM JDT1 L JOIN OJDT J ON J.TransId = L.TransId JOIN OVTG G ON G.Code = L.VatGroup
  LEFT JOIN B1_MarketingDocumentsView M ON M.ObjType = J.TransType AND M.DocEntry = J.CreatedBy
  LEFT JOIN OCRD C ON C.CardCode = M.CardCode
  WHERE L.VatLine = 'Y';

-- What the stand-in's SQL dialect bridge maps the catalogue, msdb and procedures to (see Dialect.cs).
CREATE TABLE SBO_PROCEDURES (Name nvarchar PRIMARY KEY, Params nvarchar, Body nvarchar);
CREATE VIEW SBO_OBJECTS AS SELECT name, name AS object_id, type FROM sqlite_master UNION ALL SELECT Name, Name, 'P' FROM SBO_PROCEDURES;
CREATE TABLE SBO_MSDB_BACKUPSET (database_name nvarchar, backup_finish_date datetime);

-- Journal entries and journal vouchers' entries waiting for posting: O<T> headers, <T>1 lines.
-- each JDT BTF
CREATE TABLE O{T} (TransId int PRIMARY KEY, Number int, BatchNum int, BtfStatus nvarchar, TransType nvarchar, ObjType nvarchar,
  BaseRef nvarchar, Ref1 nvarchar, Ref2 nvarchar, Ref3 nvarchar, Memo nvarchar, RefDate datetime, TaxDate datetime, DueDate datetime,
  VatDate datetime, Series int, DocSeries int, TransCode nvarchar, AutoVAT nvarchar, Corisptivi nvarchar, CreatedBy int, DeferedTax nvarchar, FolioNum int,
  FolioPref nvarchar, LocTotal numeric, StornoToTr int, Indicator nvarchar, UserSign int);
CREATE TABLE {T}1 (TransId int, Line_ID int, Account nvarchar, ShortName nvarchar, ContraAct nvarchar, Debit numeric, Credit numeric,
  SYSDeb numeric, SYSCred numeric, FCDebit numeric, FCCredit numeric, FCCurrency nvarchar, BalDueDeb numeric, BalDueCred numeric,
  BalFcDeb numeric, BalFcCred numeric, BalScDeb numeric, BalScCred numeric, LineMemo nvarchar, RefDate datetime, TaxDate datetime,
  DueDate datetime, VatDate datetime, TransType nvarchar, ObjType nvarchar, BatchNum int, BPLId int, Project nvarchar, ProfitCode nvarchar,
  OcrCode2 nvarchar, OcrCode3 nvarchar, OcrCode4 nvarchar, OcrCode5 nvarchar, VatGroup nvarchar, VatLine nvarchar, VatRate numeric,
  VatAmount numeric, TotalVat numeric, SYSVatSum numeric, SYSTVat numeric, BaseSum numeric, SYSBaseSum numeric, EquVatRate numeric,
  EquVatSum numeric, SYSEquSum numeric, GrossValue numeric, GrossValFc numeric, TaxType nvarchar, TaxCode nvarchar, TaxPostAcc nvarchar,
  DebCred nvarchar, SourceLine int, SourceID int, CreatedBy int, Ref1 nvarchar, Ref2 nvarchar, Ref2Date datetime, Ref3Line nvarchar,
  BaseRef nvarchar, Closed nvarchar, IntrnMatch int, ExtrMatch int, MultMatch int, MthDate datetime, ToMthSum numeric, LineType int,
  Indicator nvarchar, FinncPriod int, AdjTran nvarchar, CenVatCom int, CheckAbs int, ClsInTP int, DunDate datetime, DunWizBlck nvarchar,
  DunnLevel int, IsNet nvarchar, LicTradNum nvarchar, Location int, LogInstanc int, LvlUpdDate datetime, MIEntry int, MIVEntry int,
  MatType int, PayBlckRef int, PayBlock nvarchar, PaymentRef nvarchar, PstngType nvarchar, RelLineID int, RelTransId int, RelType nvarchar,
  RevSource nvarchar, SequenceNr int, StaCode nvarchar, StaType int, StornoAcc nvarchar, SystemRate numeric, TransCode nvarchar,
  UserSign int, ValidFrom datetime, ValidFrom2 datetime, ValidFrom3 datetime, ValidFrom4 datetime, ValidFrom5 datetime, WTApplied numeric,
  WTAppliedF numeric, WTAppliedS numeric, WTLiable nvarchar, WTLine nvarchar, WTSum numeric, WTSumFC numeric, WTSumSC numeric,
  WTaxCode nvarchar, PRIMARY KEY (TransId, Line_ID));

-- Incoming and outgoing payments: O<T> headers, <T>2 the documents paid.
-- each RCT VPM
CREATE TABLE O{T} (DocEntry int PRIMARY KEY, DocNum int, ObjType nvarchar, DocType nvarchar, Canceled nvarchar, Series int,
  DocDate datetime, DocDueDate datetime, TaxDate datetime, VatDate datetime, CardCode nvarchar, CardName nvarchar, CounterRef nvarchar,
  TrsfrAcct nvarchar, TrsfrDate datetime, TrsfrRef nvarchar, TrsfrSum numeric, DocTotal numeric, Handwrtten nvarchar, BPLId int,
  PayMth nvarchar, TransId int, Comments nvarchar, JrnlMemo nvarchar);
CREATE TABLE {T}2 (DocNum int, InvoiceId int, DocEntry int, InvType nvarchar, InstId int, SumApplied numeric, DcntSum numeric,
  PRIMARY KEY (DocNum, InvoiceId));

-- Marketing documents and drafts: O<T> headers, <T>1 lines, <T>5 withholding tax, <T>6 installments, <T>10 special lines,
-- <T>12 tax extension.
-- each INV RIN DLN RDN RDR QUT PCH RPC PDN RPD POR DRF DPI DPO CPI CPV CSI CSV
CREATE TABLE O{T} (DocEntry int PRIMARY KEY, DocNum int, ObjType nvarchar, DocType nvarchar, DocStatus nvarchar, CANCELED nvarchar,
  Series int, DocDate datetime, DocDueDate datetime, TaxDate datetime, VatDate datetime, CardCode nvarchar, CardName nvarchar,
  NumAtCard nvarchar, Address nvarchar, Comments nvarchar, JrnlMemo nvarchar, DocCur nvarchar, DocRate numeric, DocTotal numeric,
  DocTotalFC numeric, DocTotalSy numeric, VatSum numeric, VatSumFC numeric, VatSumSy numeric, PaidToDate numeric, PaidFC numeric,
  PayBlock nvarchar, PayBlckRef int, PeyMethod nvarchar, GroupNum int, Installmnt int, Project nvarchar, BPLId int, TransId int,
  FinncPriod int, CIG int, CUP int, Isdeferred nvarchar, UserSign int);
CREATE TABLE {T}1 (DocEntry int, LineNum int, ObjType nvarchar, ItemCode nvarchar, Dscription nvarchar, AcctCode nvarchar,
  Quantity numeric, Price numeric, LineTotal numeric, TotalFrgn numeric, TotalSumSy numeric, VatGroup nvarchar, VatPrcnt numeric,
  VatSum numeric, VatSumFrgn numeric, VatSumSy numeric, DedVatSum numeric, GTotal numeric, GTotalFC numeric, Currency nvarchar,
  BaseEntry int, BaseType int, BaseLine int, LineType nvarchar, Project nvarchar, OcrCode nvarchar, OcrCode2 nvarchar,
  OcrCode3 nvarchar, OcrCode4 nvarchar, OcrCode5 nvarchar, DocDate datetime, PRIMARY KEY (DocEntry, LineNum));
CREATE TABLE {T}5 (AbsEntry int, LineNum int, WTCode nvarchar, Category nvarchar, WTAmnt numeric);
CREATE TABLE {T}6 (DocEntry int, InstlmntID int, ObjType nvarchar, DueDate datetime, InsTotal numeric, InstPrcnt numeric,
  PaidToDate numeric, WTApplied numeric, Status nvarchar, PRIMARY KEY (DocEntry, InstlmntID));
CREATE TABLE {T}10 (DocEntry int, LineSeq int, AftLineNum int, OrderNum int, LineText nvarchar);
CREATE TABLE {T}12 (DocEntry int PRIMARY KEY, CityB nvarchar, CountryB nvarchar, StateB nvarchar);
