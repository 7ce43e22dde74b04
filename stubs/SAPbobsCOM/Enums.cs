// Stand-in for the ERP's data API (SAPbobsCOM): the enumerations the add-on uses, each with the numbers
// of the SDK help (only the members the add-on names, plus the neighbours a column value maps to).
namespace SAPbobsCOM
{
    public enum BoYesNoEnum { tNO = 0, tYES = 1 }
    public enum BoFieldTypes { db_Alpha = 0, db_Memo = 1, db_Numeric = 2, db_Date = 3, db_Float = 4 }
    public enum BoFldSubTypes
    {
        st_None = 0, st_Phone = 35, st_Percentage = 37, st_Address = 63, st_Link = 66, st_Checkbox = 67, st_Image = 73,
        st_Measurement = 77, st_Price = 80, st_Quantity = 81, st_Rate = 82, st_Sum = 83, st_Time = 84,
    }
    public enum BoWfTransOpt { wf_Commit = 0, wf_RollBack = 1 }
    public enum BoUTBTableType { bott_NoObject = 0, bott_MasterData = 1, bott_MasterDataLines = 2, bott_Document = 3 }
    public enum BoUPTOptions { bou_FullReadNone = 0, bou_FullNone = 1 }
    public enum BoUDOObjType { boud_MasterData = 1, boud_Document = 3 }
    public enum BoPermission { boper_Full = 1, boper_ReadOnly = 2, boper_None = 3 }
    public enum BoFormattedSearchActionEnum { bofsaNone = 0, bofsaValidValues = 1, bofsaQuery = 2 }
    public enum BoDataServerTypes
    {
        dst_MSSQL = 1, dst_MSSQL2005 = 4, dst_MSSQL2008 = 6, dst_MSSQL2012 = 7, dst_MSSQL2014 = 8, dst_HANADB = 9,
        dst_MSSQL2016 = 10, dst_MSSQL2017 = 11, dst_MSSQL2019 = 15,
    }
    public enum BoXmlExportTypes { xet_AllNodes = 0, xet_ValidNodesOnly = 1, xet_NodesAsProperties = 2, xet_ExportImportMode = 3 }
    public enum RecordsetXMLModeEnum { rxmData = 0, rxmDataWithPrimaryKeys = 1, rxmOnlyPrimaryKeys = 2 }
    public enum BoMoneyPrecisionTypes { mpt_Sum = 0, mpt_Price = 1, mpt_Rate = 2, mpt_Quantity = 3, mpt_Percent = 4 }
    public enum BoCardTypes { cCustomer = 0, cSupplier = 1, cLid = 2 }
    public enum BoCardCompanyTypes { cCompany = 0, cPrivate = 1, cGovernment = 2, cEmployee = 3 }
    public enum BoDocumentTypes { dDocument_Items = 0, dDocument_Service = 1 }
    // Document_Lines.LineType is a BoDocLineType (dlt_Regular = 0, dlt_Alternative = 1); the add-on compares it with
    // BoDocumentLineType.bodt_Item, which the help pages reached do not list: it stands for the regular item line.
    public enum BoDocLineType { dlt_Regular = 0, dlt_Alternative = 1 }
    public enum BoDocumentLineType { bodt_Item = 0 }
    public enum BoRcptTypes { rCustomer = 0, rAccount = 1, rSupplier = 2 }
    public enum BoRcptInvTypes
    {
        it_JournalEntry = 30, it_Invoice = 13, it_CredItnote = 14, it_Return = 16, it_PurchaseInvoice = 18,
        it_PurchaseCreditNote = 19, it_PurchaseReturn = 21, it_DownPayment = 203, it_PurchaseDownPayment = 204,
    }
    public enum TransTypesEnum
    {
        ttAllTransactions = 0, ttOpeningBalance = 1, ttClosingBalance = 2, ttARInvoice = 3, ttARCredItnote = 4, ttDelivery = 5,
        ttReturn = 6, ttAPInvoice = 7, ttAPCreditNote = 8, ttPurchaseDeliveryNote = 9, ttPurchaseReturn = 10, ttReceipt = 11,
        ttDeposit = 12, ttJournalEntry = 13, ttVendorPayment = 14, ttDownPayment = 31, ttPurchaseDownPayment = 32,
    }
    public enum BoVatCategoryEnum { bovcInputTax = 0, bovcOutputTax = 1 }
    public enum BoActivities { cn_Conversation = 0, cn_Meeting = 1, cn_Task = 2, cn_Other = 3, cn_Note = 4 }
    public enum BoMsgRcpTypes { rt_RandomUser = -1, rt_ContactPerson = 11, rt_InternalUser = 12 }
    public enum BoPaymentMeansEnum { bopmCheck = 0, bopmBankTransfer = 1, bopmBillOfExchange = 2 }
    // Project.Active is a BoYesNoEnum in the help; the add-on compares it with this enumeration's tNO.
    public enum BoProjectActiveEnum { tNO = 0, tYES = 1 }
    public enum GeneralServiceDataInterfaces { gsGeneralDataCollection = 0, gsGeneralData = 1, gsGeneralCollectionParams = 2, gsGeneralDataParams = 3 }
    public enum CompanyServiceDataInterfaces { csdiCompanyInfo = 0, csdiAdminInfo = 1, csdiPeriodCategory = 2, csdiPeriodCategoryParams = 3 }
    public enum CountriesServiceDataInterfaces { csCountry = 0, csCountriesParams = 1, csCountryParams = 2 }
    public enum ProjectsServiceDataInterfaces { psProject = 0, psProjectsParams = 1, psProjectParams = 2 }
    public enum DimensionsServiceDataInterfaces { dsDimension = 0, dsDimensionsParams = 1, dsDimensionParams = 2 }
    public enum SeriesServiceDataInterfaces { ssdiSeries = 0, ssdiSeriesCollection = 1, ssdiSeriesParams = 2, ssdiDocumentSeriesParams = 3, ssdiDocumentTypeParams = 5 }
    // SeriesService is 35 in the help; the numbers of the other three were not in the pages reached. They are only
    // handed back to CompanyService.GetBusinessService, so distinct values serve.
    public enum ServiceTypes { SeriesService = 35, CountriesService = 1036, DimensionsService = 1037, ProjectsService = 1038 }
}
