#pragma warning disable CS8981

namespace VELLANIA.ServiceLayerClient.Models.CompanyService
{
    /// <summary>
    /// Property names have no JsonProperty attributes, so under the shared settings each one must
    /// match the JSON member name exactly. Members the service sends that are not listed here are
    /// ignored, and nullable properties missing from the response stay null.
    /// </summary>
    public class CompanyInfoResponse
    {

        /// <summary>
        /// Gets or sets the version.
        /// </summary>
        public long? Version { get; set; }

        /// <summary>
        /// Gets or sets the enable expenses management.
        /// </summary>
        public BoYesNoEnum EnableExpensesManagement { get; set; }

        /// <summary>
        /// Gets or sets the enable account segmentation.
        /// </summary>
        public BoYesNoEnum EnableAccountSegmentation { get; set; }

        /// <summary>
        /// Gets or sets the enable bill of exchange.
        /// </summary>
        public BoYesNoEnum EnableBillOfExchange { get; set; }

        /// <summary>
        /// Gets or sets the base date for exchange rate.
        /// </summary>
        public string? BaseDateForExchangeRate { get; set; }

        /// <summary>
        /// Gets or sets the bisr bank account key.
        /// </summary>
        public string? BISRBankActKey { get; set; }

        /// <summary>
        /// Gets or sets the bisr bank country.
        /// </summary>
        public string? BISRBankCountry { get; set; }

        /// <summary>
        /// Gets or sets the bisr bank number.
        /// </summary>
        public string? BISRBankNo { get; set; }

        /// <summary>
        /// Gets or sets the bisr bank account.
        /// </summary>
        public string? BISRBankAccount { get; set; }

        /// <summary>
        /// Gets or sets the bisr branch.
        /// </summary>
        public string? BISRBranch { get; set; }

        /// <summary>
        /// Gets or sets the maximum records in chose from list.
        /// </summary>
        public int? MaxRecordsInChooseFromList { get; set; }

        /// <summary>
        /// Gets or sets the enable quantity availability check.
        /// </summary>
        public BoYesNoEnum EnableCheckQuantityInRDR { get; set; }

        /// <summary>
        /// Gets or sets the SRI management system.
        /// </summary>
        public string? SRIManagementSystem { get; set; }

        /// <summary>
        /// Gets or sets the automatic sri creation on receipt.
        /// </summary>
        public BoYesNoEnum AutoSRICreationOnReceipt { get; set; }

        /// <summary>
        /// Gets or sets the IEPS payer.
        /// </summary>
        public BoYesNoEnum IEPSPayer { get; set; }

        /// <summary>
        /// Gets or sets the default number of days for order cancellation.
        /// </summary>
        public int? DefaultDaysForOrdCanc { get; set; }

        /// <summary>
        /// Gets or sets the percent of total acquisition.
        /// </summary>
        public double? PercentOfTotalAcquisition { get; set; }

        /// <summary>
        /// Gets or sets the minimum base amount per document.
        /// </summary>
        public double? MinimumBaseAmountPerDoc { get; set; }

        /// <summary>
        /// Gets or sets the enable sharing series.
        /// </summary>
        public BoYesNoEnum EnableSharingSeries { get; set; }

        /// <summary>
        /// Gets or sets the data ownership indication.
        /// </summary>
        public BoYesNoEnum DataOwnershipIndication { get; set; }

        /// <summary>
        /// Gets or sets the minimum amount for Appendix OP.
        /// </summary>
        public double? MinimumAmountForAppndixOP { get; set; }

        /// <summary>
        /// Gets or sets the display transactions by default.
        /// </summary>
        public BoYesNoEnum DisplayTransactionsByDflt { get; set; }

        /// <summary>
        /// Gets or sets the default stamp tax.
        /// </summary>
        public string? DefaultStampTax { get; set; }

        /// <summary>
        /// Gets or sets the minimum amount for annual list.
        /// </summary>
        public double? MinimumAmountForAnnualList { get; set; }

        /// <summary>
        /// Gets or sets the block stock for negative quantity.
        /// </summary>
        public BoYesNoEnum BlockStockNegativeQuantity { get; set; }

        /// <summary>
        /// Gets or sets the automatically create equivalency card for a customer.
        /// </summary>
        public BoYesNoEnum AutoCreateCustomerEqCard { get; set; }

        /// <summary>
        /// Gets or sets the maximum number of documents in payment.
        /// </summary>
        public int? MaxNumberOfDocumentsInPmt { get; set; }

        /// <summary>
        /// Gets or sets the enable stock related to no cost price.
        /// </summary>
        public BoYesNoEnum EnableStockRelNoCostPrice { get; set; }

        /// <summary>
        /// Gets or sets the name of the company.
        /// </summary>
        public string? CompanyName { get; set; }

        /// <summary>
        /// Gets or sets the group lines in VAT calculation.
        /// </summary>
        public BoYesNoEnum GroupLinesInVATCalculation { get; set; }

        /// <summary>
        /// Gets or sets the tax calculation system.
        /// </summary>
        public string? TaxCalculationSystem { get; set; }

        /// <summary>
        /// Gets or sets the enable transaction notification.
        /// </summary>
        public BoYesNoEnum EnableTransactionNotification { get; set; }

        /// <summary>
        /// Gets or sets the enable conversion with a different account.
        /// </summary>
        public BoYesNoEnum EnableConversionDifferentAcct { get; set; }

        /// <summary>
        /// Gets or sets the B1i time out.
        /// </summary>
        public int? B1iTimeOut { get; set; }

        /// <summary>
        /// Gets or sets the language code.
        /// </summary>
        public string? LanguageCode { get; set; }

        /// <summary>
        /// Gets or sets the localization.
        /// </summary>
        public string? Localization { get; set; }
    }
}
