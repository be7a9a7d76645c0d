/*
 * Holds the quote fields that the server data access fills and reads, most of them plain
 * auto-properties, plus three small methods. CashDepositsTotal sums QuotePayments, and
 * HasSpecialOrderData tests the special order flags and status kept here. A property with a public
 * setter whose type is a string, primitive, enum, Guid, DateTime or decimal also travels as an
 * attribute of the quote's XML serialization and is copied by SmartClone. Lists and arrays travel
 * by neither path, so whoever fills the quote must set them again.
 */
using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class clsQuotation
    {
        /// <summary>
        /// These start as new objects rather than null, so a freshly constructed quote can be read
        /// without null checks.
        /// </summary>
        public OrderVerificationFields OrderVerificationFields { get; set; } = new OrderVerificationFields();
        public TouchQuoteInformation TouchQuote { get; set; } = new TouchQuoteInformation();
        /// <summary>
        /// A list, so neither the serialization nor SmartClone's value copy carries it; a clone
        /// starts with a fresh empty one.
        /// </summary>
        public List<LineItemMasterDealerVendor> DealerVendors { get; set; } = new List<LineItemMasterDealerVendor>();
        public QuoteDiscountTotal QuoteDiscountTotal { get; set; } = new QuoteDiscountTotal();
        /// <summary>
        /// Starts as an array of zero attachments, so a loop over it works on a new quote;
        /// SpecialOrderAttachmentFileNameMulti below has no default and stays null until set.
        /// </summary>
        public byte[][] SpecialOrderAttachmentDataMulti { get; set; } = new byte[0][];
        public ABTestCodeCollection TestCodes { get; set; } = new ABTestCodeCollection();
        public TemplateInfo TemplateInfo { get; set; } = new TemplateInfo();
        public List<FENMEROWebViewPhoto> ViewPhotos { get; set; } = new List<FENMEROWebViewPhoto>();

        /// <summary>
        /// Replaces the collection outright, null included, so later readers of TestCodes get
        /// whatever was passed rather than the empty default.
        /// </summary>
        public void SetTestCodes(ABTestCodeCollection testCodes)
        {
            TestCodes = testCodes;
        }

        /// <summary>The quote's cash deposits; includeIncomplete counts payments not yet completed.</summary>
        public double CashDepositsTotal(bool includeIncomplete)
        {
            // Each payment's Amount is summed as a double; a quote whose payment list is null
            // gives 0.
            double total = 0;
            if (QuotePayments != null)
            {
                foreach (QuotePayment payment in QuotePayments)
                {
                    // With includeIncomplete every payment counts, whatever its status; otherwise
                    // only those whose status is SUCCESS_OR_APPROVED. Example: 100 approved and 50
                    // pending give 150 with true and 100 with false.
                    if (includeIncomplete || payment.PaymentStatus == TransactionStatuses.SUCCESS_OR_APPROVED)
                        total += (double)payment.Amount;
                }
            }
            return total;
        }

        /// <summary>Whether the quote is or was a special order (a special order flag or a status is set).</summary>
        public bool HasSpecialOrderData()
        {
            // Any one of the four flags, or any nonzero status ID, is enough: with all flags false
            // but SpecialOrderStatusID 3 the result is still true.
            return SpecialOrderQuote || SpecialOrderQuoteSoft || SpecialOrderApproval || SpecialOrderUserRequestedReview || SpecialOrderStatusID != 0;
        }

        public List<TormeVex.QuoteDiscount> QuoteDiscounts { get; set; } = new List<TormeVex.QuoteDiscount>();
        public int ConstructionSubType { get; set; }
        public int ConstructionType { get; set; }
        public string DisclaimerPreference { get; set; }
        public float FreightPctPreference { get; set; }
        public bool FreightTaxablePreference { get; set; }
        public float LaborAmtPreference { get; set; }
        public float LaborPctPreference { get; set; }
        public bool LaborTaxablePreference { get; set; }
        public float MarginAmtPreference { get; set; }
        public float MarginPctPreference { get; set; }
        public float FreightAmtPreference { get; set; }
        public double Tax1Preference { get; set; }
        public double Tax2Preference { get; set; }
        public double CPCMarginAmtPreference { get; set; }
        public double CPCMarginPctPreference { get; set; }
        /// <summary>
        /// Nullable, so GetDiscountEffectiveDate can tell an unset date apart and use today
        /// instead. As a Nullable&lt;DateTime&gt; it is not among the types written as attributes,
        /// but SmartClone's value-type pass does copy it onto the clone.
        /// </summary>
        public DateTime? EffectiveDate { get; set; }
        /// <summary>
        /// Lines that DeleteLineItemMaster took out of LineItemMasters wait here for the save;
        /// LineItemMasterToDeleteCount reports 0 when this is null. It is not serialized, and a
        /// clone starts with an empty list, so pending deletions stay with the original quote.
        /// </summary>
        public List<TormeVex.Quotation.clsLineItemMaster> LineItemMasterListToDelete { get; set; } = new List<TormeVex.Quotation.clsLineItemMaster>();
        public string[] SpecialOrderAttachmentFileNameMulti { get; set; }

        /// <summary>
        /// Those of these types that are enums are serialized by name and read back with
        /// Enum.Parse.
        /// </summary>
        public SpecialOrderWorkStatuses SpecialOrderWorkStatus { get; set; }
        public SiteMeasurementStatuses SiteMeasurementStatus { get; set; }
        public Opportunity Opportunity { get; set; }
        public ServiceTypes ServiceType { get; set; }
        public PriceProtectionStatuses PriceProtectionStatus { get; set; }
        public DevFundStatuses DevFundStatus { get; set; }
        public WebContainerType WebContainerType { get; set; }


        public CanceledStatus PreviousCancelledStatus { get; set; }
        public string PriceBookBackendName { get; set; }

        public bool SpecialOrderApproval { get; set; }
        public string SpecialOrderApprovalNotes { get; set; }
        public Guid SpecialOrderAssignedToUserID { get; set; }
        public bool SpecialOrderEngineerOnOrder { get; set; }
        /// <summary>
        /// DateTime fields like this one are DateTime.MinValue on a new quote and are serialized in
        /// round-trip form, so their Kind survives a save and load.
        /// </summary>
        public DateTime SpecialOrderExpireDate { get; set; }
        public Guid SpecialOrderOwnerUserID { get; set; }
        public bool SpecialOrderProcessComplete { get; set; }
        public bool SpecialOrderQuantityReapproval { get; set; }
        public bool SpecialOrderQuote { get; set; }
        public bool SpecialOrderQuoteSoft { get; set; }
        /// <summary>
        /// Read by HasSpecialOrderData: any nonzero value marks the quote as holding special order
        /// data.
        /// </summary>
        public int SpecialOrderStatusID { get; set; }
        public bool SpecialOrderUserRequestedReview { get; set; }
        public DateTime SiteMeasurementDate { get; set; }
        public int EventID { get; set; }
        public double CreditCashDiscountPct { get; set; }
        public string CreditComments { get; set; }
        public double CreditDiffAmt1 { get; set; }
        public double CreditDiffAmt2 { get; set; }
        public double CreditDiffAmt3 { get; set; }
        public bool CreditInternal { get; set; }
        public string CreditMemoNumber { get; set; }
        public bool CreditPriorYear { get; set; }
        public string CreditRGA { get; set; }
        public double TotalDealerH { get; set; }
        public bool TotalDealerHOverRide { get; set; }
        public double TotalDealerMisc { get; set; }
        public bool TotalDealerMiscOverRide { get; set; }
        public double TotalDealerSH { get; set; }
        public bool TotalDealerSHOverRide { get; set; }
        public bool TotalDealerTax1OverRide { get; set; }
        public bool TotalDealerTax2OverRide { get; set; }
        public bool SendOrderAcknowledgement { get; set; }
        public Guid TwoStepCompanyID { get; set; }
        public CanceledStatus Cancled { get; set; }
        public DateTime ContractDate { get; set; }
        public int CurrencyID { get; set; }
        public int CustomerPaymentTermsID { get; set; }
        public int CustomerTaxCodeID { get; set; }
        public bool Forecast { get; set; }
        public string InvoiceID { get; set; }
        public bool IsAlternateQuote { get; set; }
        public bool IsInvoiced { get; set; }
        public string Lot { get; set; }
        public string Model { get; set; }
        public int OrderType { get; set; }
        public bool PackedForExport { get; set; }
        public double PaymentDiscountAmount { get; set; }
        public double PaymentDiscountPercent { get; set; }
        public bool PKCustomSetupChargeRemoved { get; set; }
        public int POStatusCode { get; set; }
        public bool PrefinishDefaulted { get; set; }
        public bool PrefinishSelected { get; set; }
        public int PriceBook { get; set; }
        public bool ReadOnly { get; set; }
        public bool ShipFullOrder { get; set; }
        public double SpecialRoutingCharge { get; set; }
        public string TeamMember { get; set; }
        public int PromotionID { get; set; }
        public DateTime CompletionDate { get; set; }
        public DateTime CustomerDeliveryDate { get; set; }
        public DateTime EngineeringDate { get; set; }
        public DateTime FirstSentToEngineeringDate { get; set; }
        public string CPRNumber { get; set; }
        public string DropNumber { get; set; }
        public FOB FOB { get; set; }
        public DateTime LoadDate { get; set; }
        public bool Hold { get; set; }
        public bool SkipCreditHold { get; set; }
        public Guid ShippingMethodID { get; set; }
        public Guid ShippingZoneID { get; set; }
        public DateTime PriceLockExpiration { get; set; }
        public DateTime PriceLockReference { get; set; }
        public bool DepositReceived { get; set; }
        public bool DepositRequired { get; set; }
        public DateTime OrderAcknowledgementDate { get; set; }
        public OrderAcknowledgementTypes OrderAcknowledgementType { get; set; }
        public string AuthorizationNumber { get; set; }
        public string Block { get; set; }
        public double RestockPct { get; set; }
        public Guid SourceQuoteID { get; set; }
        /// <summary>
        /// A WeltaRia.WebCommon type; it travels as an attribute only if it is an enum or another
        /// of the accepted value kinds.
        /// </summary>
        public WeltaRia.WebCommon.QuoteHashCodeTypeVersion HashCodeTypeVersion { get; set; }
        public Guid MyBuildTokenId { get; set; }
        public int WebCustomerID { get; set; }
        public PaymentInformation PaymentInformation { get; set; }
        public PaymentInformation DepositInformation { get; set; }
        public InsuranceChargeList InsuranceCharges { get; set; }
        public bool RemoveOrderHolds { get; set; }
        public DateTime LastQuoteHeaderChange { get; set; }
        public SetupChargeList SetupCharges { get; set; } = new SetupChargeList();
        public QuoteWarrantyInfo WarrantyInfo { get; set; } = new QuoteWarrantyInfo();
        public bool ForceReorderFromVendor { get; set; }
        public DateTime StartQuoteDate { get; set; }
        public DateTime StartOrderDate { get; set; }
        public DateTime StartShipDate { get; set; }
        public DateTime StopQuoteDate { get; set; }
        public DateTime StopOrderDate { get; set; }
        public DateTime StopShipDate { get; set; }
        public bool ManagedAccessoriesDirty { get; set; }
        public List<ManagedAccessory> ManagedAccessories { get; set; } = new List<ManagedAccessory>();
        public string Preferences { get; set; }
        public bool QuoteHeaderFieldsChanged { get; set; }
        public int WindowStore { get; set; }
        public bool HasNoManufacturerLines { get; set; }
        public string IntegrationID2 { get; set; }
        /// <summary>
        /// long and the int fields around it are primitives, so each is written in invariant
        /// culture and read back with Convert.ChangeType.
        /// </summary>
        public long IntegrationIDINT { get; set; }
        public long IntegrationIDINT2 { get; set; }
        public Guid JobSiteID { get; set; }
        public double TotalDealerTax1 { get; set; }
        public double TotalDealerTax2 { get; set; }
        public QuoteStatus PreServerProcessingStatus { get; set; }
        /// <summary>
        /// A stored counter that travels with the quote, apart from NextLineItemNumber and
        /// NextLineItemMasterNumber, which are computed from the lines on each read.
        /// </summary>
        public int NextItemID { get; set; }
        public int NextChildNumber { get; set; }
        public int QuoteHeaderExpandableField { get; set; }
        public DateTime QuoteHeaderExpandableDateField { get; set; }
        public bool QuoteHeaderExpandableBitField { get; set; }
        public int QuoteTemplateID { get; set; }
        public string ShipHash { get; set; }
        public double TaxRatePercent { get; set; }
        public double TaxRateAmount { get; set; }
        public bool StartedAsPO { get; set; }
        public int POOrderRoutingID { get; set; }
        public int ClientDisclaimerID { get; set; }
        public float PriceAdjustmentFactor { get; set; }
        public DateTime PriceProtectionDate { get; set; }
        public bool PriceProtection { get; set; }
        public Guid ParentClientID { get; set; }
        /// <summary>
        /// Byte arrays such as this one and SpecialOrderAttachmentData are not serialized types, so
        /// a serialization round trip drops them and SmartClone does not copy them.
        /// </summary>
        public byte[] NewQuoteQuestionValuesNative { get; set; }
        public string Token { get; set; }
        public DateTime OrderDateTime { get; set; }
        public string ClientIntegrationID2 { get; set; }
        public bool ForceQuoteVerification { get; set; }
        /// <summary>
        /// decimal is written with Convert.ToString in invariant culture, so all of its digits are
        /// kept.
        /// </summary>
        public decimal TotalSurtaxAmt { get; set; }
        public int WorkflowQueueQuoteStatus { get; set; }
        public DateTime WorkflowQueueLastChangedDate { get; set; }
        public bool AllLinesPastLRD { get; set; }
        public DateTime RetentionBillDate { get; set; }
        public WeltaRia.WebCommon.TwoStepCompanyMarkupPriceTypes TwoStepCompanyMarkupPriceType { get; set; }
        public Scheduling.ScheduledStatus ManufacturingStatus { get; set; }
        public byte[] SpecialOrderAttachmentData { get; set; }
        public string SpecialOrderAttachmentFileName { get; set; }
        public string SpecialOrderExtraFieldsXml { get; set; }
        /// <summary>
        /// CalculateDiscountAmount subtracts this from TotalDealerPriceWithoutDiscount: with 1000
        /// without discount and 850 here, DiscountAmount is 150 and DiscountPercent then 15.
        /// </summary>
        public double TotalDealerPrice { get; set; }
        public double TotalTwoStepPrice { get; set; }
        public double TotalCustomerPrice { get; set; }
        public double OriginalTotalCustomerPrice { get; set; }
        public bool ShipDateLocked { get; set; }
        public bool ExtendedInstallWarranty { get; set; }
        public DateTime DevFundDate { get; set; }
        public decimal DevFundEst { get; set; }
        public bool QuoteShell { get; set; }
        public int NumberOfTimesOrdered { get; set; }
        public Guid OrderBy { get; set; }
        /// <summary>
        /// A property separate from ShippingInfo, which holds a ClientShippingInfo.
        /// </summary>
        public QuoteShippingInfo quoteShippingInfo { get; set; }
        public QuoteBillingInfo QuoteBillingInfo { get; set; }
        /// <summary>
        /// Null until UpdateLinePKAttributes builds it from the lines' extra fields; each call
        /// replaces the list rather than adding to it.
        /// </summary>
        public NameValue.clsNameValueList LinePKAttributes { get; set; }
        public WeltaRia.WebCommon.TwoStepCompanyDiscountList TwoStepCompanyDiscounts { get; set; }
        public ShipDateExclusionDictionary ShipDateExclusions { get; set; }
    }
}
