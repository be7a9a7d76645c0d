/*
 * Adds to clsLineItem the server-side data of a line: pricing, taxes, special order state, dates,
 * drawings, discounts and integration fields, most of them plain auto-properties. Three checks
 * summarize that data: HasCustomerPriceOverride compares the customer price with
 * OriginalCustomerPrice, HasSpecialOrderData walks the line's public properties by reflection for
 * any set special order flag, date or text, and HasLineItemsTaxesData looks for text in four tax
 * fields. Many list properties start as empty lists, but ManagedAccessoryInformationList,
 * AppliedPromotions and the attachment arrays start null. A bitmap is kept in a private field
 * behind SetImage and GetImage.
 */
using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class clsLineItem
    {
        public string CustomerIntegrationID { get; set; }

        /// <summary>Whether the customer price was set by hand rather than priced.</summary>
        public bool HasCustomerPriceOverride()
        {
            // The two prices are compared exactly, so any difference, even a tiny rounding one,
            // counts as an override, and equal values count as none. Example: CustomerPrice 100
            // with OriginalCustomerPrice 95.5 gives true; both at 95.5 gives false.
            return CustomerPrice != OriginalCustomerPrice;
        }

        /// <summary>Whether the line is or was a special order (a special order flag or date is set).</summary>
        public bool HasSpecialOrderData()
        {
            // GetProperties returns every public property of the runtime type, across all parts of
            // this partial class and any base or derived class, so a new property whose name
            // starts with SpecialOrder is checked here without further change.
            foreach (System.Reflection.PropertyInfo property in GetType().GetProperties())
            {
                // Names are matched case-sensitively, so the lowercase specialOrderStatus is never
                // checked, and indexers are skipped because GetValue with no index arguments would
                // throw on them.
                if (!property.Name.StartsWith("SpecialOrder") || property.GetIndexParameters().Length != 0)
                    continue;
                object value = property.GetValue(this);
                // Only three kinds of value count: a true bool, a DateTime other than MinValue,
                // and non-null, non-empty text. Ints such as SpecialOrderStatusID, the nullable
                // SpecialOrderLeadTime, enums such as SpecialOrderWorkStatus and byte arrays never
                // do. Example: a line with only SpecialOrderDate set returns true; one with only
                // SpecialOrderStatusID 3 returns false.
                if (value is bool flag && flag || value is DateTime date && date != DateTime.MinValue || value is string text && text.Length > 0)
                    return true;
            }
            // Reached when no SpecialOrder property passes, as on a line where every such flag is
            // false, every date is MinValue and every text is null or empty.
            return false;
        }

        /// <summary>Whether the line has any tax data to save: a field of LineItemsTaxes, the values ZALDETIA.RemoteDataAccessSQL's SaveLineItemsTaxes writes.</summary>
        public bool HasLineItemsTaxesData()
        {
            // The taxable fields are text, so any non-empty value, even one like "False" or "0",
            // counts as tax data; only null or empty counts as absent. The bool FreightTaxable,
            // LaborTaxable and DealerIsTaxable are not looked at.
            return !string.IsNullOrEmpty(DealerFreightTaxable) || !string.IsNullOrEmpty(DealerHandlingTaxable) || !string.IsNullOrEmpty(DealerMiscTaxable)
                || !string.IsNullOrEmpty(TotalSurtaxAmt);
        }

        public StopTypeEnum StopType { get; set; }

        /// <summary>
        /// These members start with new objects, so a new line can read or add to them without a
        /// null check.
        /// </summary>
        public LineItemDrawingList AdditionalDrawings { get; set; } = new LineItemDrawingList();
        public CustomColor CustomColor { get; set; } = new CustomColor();
        public List<string> LineColors { get; set; } = new List<string>();
        public TouchQuoteLineItemInformation TouchQuote { get; set; } = new TouchQuoteLineItemInformation();
        public TouchTimeList TouchTimes { get; set; } = new TouchTimeList();
        public List<NameValue.clsNameValueVisible> TwoStepCompanyDiscounts { get; set; } = new List<NameValue.clsNameValueVisible>();
        /// <summary>
        /// A private field rather than a property, so neither the reflection in HasSpecialOrderData
        /// nor the property-by-property copy in the copying clsLineItem constructor reaches it; a
        /// copy made that way starts with no image.
        /// </summary>
        private System.Drawing.Bitmap m_oImage;

        /// <summary>
        /// Keeps the reference as given, so the caller and this line share one bitmap; passing null
        /// clears it.
        /// </summary>
        public void SetImage(System.Drawing.Bitmap image)
        {
            m_oImage = image;
        }

        /// <summary>
        /// Null until SetImage has been called with a bitmap.
        /// </summary>
        public System.Drawing.Bitmap GetImage()
        {
            return m_oImage;
        }

        public bool CalculatePrice { get; set; }
        public string Limitations { get; set; }
        public bool LockOutServiceFlag { get; set; }
        public bool MaximumQtyEnabled { get; set; }
        public string PackageSeparate { get; set; }
        /// <summary>
        /// TotalSurtaxAmt and the three dealer taxable texts below are the four fields
        /// HasLineItemsTaxesData reads; another tax field counts there only once added to that
        /// check.
        /// </summary>
        public string TotalSurtaxAmt { get; set; }
        public List<TormeVex.Quotation.AppliedCustomerPromotion> AppliedCustomerPromotions { get; set; } = new List<TormeVex.Quotation.AppliedCustomerPromotion>();
        public string DealerFreightTaxable { get; set; }
        public string DealerHandlingTaxable { get; set; }
        public string DealerMiscTaxable { get; set; }
        /// <summary>
        /// Its name starts with SpecialOrder, so this flag alone, when true, makes
        /// HasSpecialOrderData return true.
        /// </summary>
        public bool SpecialOrderApprovalSaved { get; set; }
        public List<TormeVex.NameValue.DiscountCode> DiscountCodes { get; set; } = new List<TormeVex.NameValue.DiscountCode>();
        public NameValue.clsNameValueVisibleList PricingModifiers { get; set; } = new NameValue.clsNameValueVisibleList();

        public AssemblyTypes AssemblyType { get; set; }
        public LineItemRetentionList Retentions { get; set; } = new LineItemRetentionList();
        public LineItemHeldItemList HeldItems { get; set; } = new LineItemHeldItemList();
        /// <summary>
        /// Unlike the lists around it, this one has no initializer and is null on a new line.
        /// </summary>
        public LineItemManagedAccessoryInformationList ManagedAccessoryInformationList { get; set; }
        /// <summary>
        /// An enum, so HasSpecialOrderData passes over it; it defaults to WaitingForAssignment, the
        /// member valued 0.
        /// </summary>
        public SpecialOrderWorkStatuses SpecialOrderWorkStatus { get; set; }
        public SpecialOrderSchedulingTypes SpecialOrderSchedulingType { get; set; }
        public LineItemLockType LockType { get; set; }


        public UserContexts UserContext { get; set; }

        public double OverriddenDealerPrice { get; set; }
        public ConfigurationStatus ConfigurationStatus { get; set; }
        /// <summary>
        /// DateTime properties here default to DateTime.MinValue, the value HasSpecialOrderData and
        /// HasStartStopDates treat as no date.
        /// </summary>
        public DateTime OrderDate { get; set; }
        public string ProjectName { get; set; }
        public string PONumber { get; set; }
        public string CPRNumber { get; set; }
        public float LineItemQuantity { get; set; }
        public Guid ShippingMethodID { get; set; }
        public float ShippingVolume { get; set; }
        public bool CanHaveServiceCharge { get; set; }
        public bool Commissionable { get; set; }
        public string CustomColorType { get; set; }
        public int CustomLineType { get; set; }
        public string CustomTextField1 { get; set; }
        public DelayedReleaseStatus DelayedReleaseStatus { get; set; }
        public bool Discountable { get; set; }
        public string GLCode { get; set; }
        public double InstallationCharge { get; set; }
        public DateTime LastRepriceDate { get; set; }
        public string ManagedAccessoryCode { get; set; }
        public bool ManufacturingNotRequired { get; set; }
        public float MaximumQty { get; set; }
        public bool NeedsCustomColor { get; set; }
        public int OSMCount { get; set; }
        public int ReasonCode { get; set; }
        public DateTime ReasonCodeDate { get; set; }
        public string RefItemNum { get; set; }
        public string RefOrderNum { get; set; }
        public string RefSequenceNum { get; set; }
        public string RefSpacerNum { get; set; }
        public int ResponsibilityCode { get; set; }
        public double RestockPct { get; set; }
        public bool RushOrder { get; set; }
        public double ServiceCharge { get; set; }
        public int TaskID { get; set; }
        public bool ZeroPrice { get; set; }
        public string Category1 { get; set; }
        public string Category2 { get; set; }
        public string Category3 { get; set; }
        public string Category4 { get; set; }
        public string Category5 { get; set; }
        public float Weight { get; set; }
        public bool SendToManufacturing { get; set; }
        public string CategoryCode { get; set; }
        public string Family { get; set; }
        public string Series { get; set; }
        public string UnitType { get; set; }
        public string Warehouse { get; set; }
        public float JambDepth { get; set; }
        public string JambDepthText { get; set; }
        public string PKNotes { get; set; }
        public bool PreFinished { get; set; }
        public float RoughOpeningHeight { get; set; }
        public float RoughOpeningWidth { get; set; }
        public float FreightPct { get; set; }
        public bool FreightTaxable { get; set; }
        public double LaborBucketAmt { get; set; }
        public float LaborBucketPct { get; set; }
        public bool LaborTaxable { get; set; }
        public bool CustomerIsTaxable { get; set; }
        public double CustomerListPriceService { get; set; }
        public double DealerFreight { get; set; }
        public double DealerMarkupAmt { get; set; }
        public double DealerMarkupPct { get; set; }
        public double PackingCharge { get; set; }
        public bool ApplyDiscToOverriddenDealerPrice { get; set; }
        public bool DealerTaxableLocked { get; set; }
        public bool SpecialOrderApproval { get; set; }
        /// <summary>
        /// This date, SpecialOrderDate, SpecialOrderEmailSent and SpecialOrderExpireDate each make
        /// HasSpecialOrderData true once set to anything but MinValue.
        /// </summary>
        public DateTime SpecialOrderApprovalDate { get; set; }
        public bool SpecialOrderCanCopy { get; set; }
        public string SpecialOrderChangesDocument { get; set; }
        public string SpecialOrderChangesInternalNotes { get; set; }
        public string SpecialOrderChangesNotApproved { get; set; }
        public DateTime SpecialOrderDate { get; set; }
        public DateTime SpecialOrderEmailSent { get; set; }
        public DateTime SpecialOrderExpireDate { get; set; }
        public bool SpecialOrderOpened { get; set; }
        /// <summary>None for a line item that is no special order (the default Test made every line one).</summary>
        public SpecialOrderStatus specialOrderStatus { get; set; } = SpecialOrderStatus.None;
        public bool SpecialUnitDrawingSet { get; set; }
        public bool SpecialUnitPricingSet { get; set; }
        /// <summary>
        /// Though about special orders, its name does not start with SpecialOrder, so
        /// HasSpecialOrderData ignores it even when true.
        /// </summary>
        public bool OnceSpecialOrderApproved { get; set; }
        public string SpecialOrderCustomField1 { get; set; }
        public string SpecialOrderCustomField2 { get; set; }
        public float TwoStepMarkupAmt { get; set; }
        public float TwoStepMarkupPct { get; set; }
        public bool DealerPriceLocked { get; set; }
        public bool ManufacturerPricingLocked { get; set; }
        public bool CustomerPriceLocked { get; set; }
        public bool CustomerListPriceLocked { get; set; }
        public bool DealerQuotePriceLocked { get; set; }
        /// <summary>
        /// HasStartStopDates reads these six dates; any one other than MinValue makes it true, and
        /// the Get...Date methods return them unchanged.
        /// </summary>
        public DateTime StartQuoteDate { get; set; }
        public DateTime StartOrderDate { get; set; }
        public DateTime StartShipDate { get; set; }
        public DateTime StopQuoteDate { get; set; }
        public DateTime StopOrderDate { get; set; }
        public DateTime StopShipDate { get; set; }
        public Guid OriginalLineItemID { get; set; }
        public string EDIString { get; set; }
        /// <summary>
        /// Both arrays start null; HasSpecialOrderData skips them, as an array is neither bool,
        /// DateTime nor text.
        /// </summary>
        public string[] SpecialOrderAttachmentFileNameMulti { get; set; }
        public byte[][] SpecialOrderAttachmentDataMulti { get; set; }
        public int ClientSKUID { get; set; }
        public StockUnits.StockUnitDescription ClientSKU { get; set; }
        /// <summary>
        /// No initializer: null on a new line, unlike AppliedCustomerPromotions, which starts as an
        /// empty list.
        /// </summary>
        public AppliedPromotionList AppliedPromotions { get; set; }
        public int ManufacturingStatus { get; set; }
        public string UnitDrawingHashCode { get; set; }
        public int UnitDrawingHashCheckDigit { get; set; }
        public List<string> ManagedAccessoryCodeList { get; set; } = new List<string>();
        public NameValue.clsNameValueVisibleList Discounts { get; set; } = new NameValue.clsNameValueVisibleList();
        public NameValue.clsNameValueVisibleList CostMods { get; set; } = new NameValue.clsNameValueVisibleList();
        public NameValue.clsNameValueVisibleList PricingModifiersCustomer { get; set; } = new NameValue.clsNameValueVisibleList();
        public System.IO.MemoryStream SerializedDrawingPrimes { get; set; }
        public byte[] SpecialUnitDrawingNative { get; set; }
        public string SpecialOrderBOM { get; set; }
        /// <summary>
        /// Being an int, this never counts in HasSpecialOrderData, and neither does
        /// SpecialOrderStatusIDOriginal.
        /// </summary>
        public int SpecialOrderStatusID { get; set; }
        public string SpecialOrderRouting { get; set; }
        public string SpecialOrderIntegrationData { get; set; }
        public bool MarginPreferencesSet { get; set; }
        public string SpecialOrderAttachementFileName { get; set; }
        public byte[] SpecialOrderAttachmentData { get; set; }
        public bool SpecialOrderQuantityReapproval { get; set; }
        public string SpecialOrderExtraFieldsXml { get; set; }
        /// <summary>
        /// IsSpecialOrderProcessComplete reads this flag for the line and, when asked to include
        /// sub-lines, for each of them in turn.
        /// </summary>
        public bool SpecialOrderProcessComplete { get; set; }
        public int SpecialOrderStatusIDOriginal { get; set; }
        public string Comment { get; set; }
        public Guid ShippingZoneID { get; set; }
        public int OrigNumber { get; set; }
        public byte[] LimitationsNative { get; set; }
        public string IntegrationData { get; set; }
        public Guid ConfiguratorID { get; set; }
        public int PurchasingStatus { get; set; }
        public DateTime ExpectedReleaseToManufacturingDate { get; set; }
        public DateTime ReleasedToManufacturingDate { get; set; }
        public DateTime StartByDate { get; set; }
        public DateTime ExpectedPurchaseDate { get; set; }
        public DateTime PurchaseDate { get; set; }
        public DateTime LastRevisionDate { get; set; }
        public bool IsPKGenerated { get; set; }
        public float DPPositive { get; set; }
        public float DPNegative { get; set; }
        public int PartNumber { get; set; }
        public bool CreatedByInternalUser { get; set; }
        public float PriceAdjustmentFactor { get; set; }
        public bool IsManagedAccessory { get; set; }
        public int LineLevel { get; set; }
        public DateTime CustomerDeliveryDate { get; set; }
        public DateTime LastModified { get; set; }
        public Guid SourceLineItem { get; set; }
        public string DescriptionXML { get; set; }
        public bool IsScreen { get; set; }
        public bool DealerIsTaxable { get; set; }
        public bool CustomerTaxableLocked { get; set; }
        public Guid PriceChangeType { get; set; }
        public int ClientSKUVersion { get; set; }
        public bool IsDoor { get; set; }
        public bool HasPKCustomSetupCharge { get; set; }
        public bool UseLinealFeet { get; set; }
        public string PKGeneratedLineID { get; set; }
        public bool ProductCodeLocked { get; set; }
        public bool HiddenLine { get; set; }
        public int ProductTypeID { get; set; }
        public bool IndependentCustomerPrice { get; set; }
        public Guid ManufacturingBranchID { get; set; }
        public Guid ShippingBranchID { get; set; }
        public int Tax1ClientsTaxCodeID { get; set; }
        public int Tax2ClientsTaxCodeID { get; set; }
        public int Tax3ClientsTaxCodeID { get; set; }
        public int Tax4ClientsTaxCodeID { get; set; }
        public bool PrintSuppressFlag { get; set; }
        public double ContractAdjustedQuantity { get; set; }
        public bool PKPreFinished { get; set; }
        public CanceledStatus VendorIndependentCanceled { get; set; }
        public string PackageName { get; set; }
        public string PackageNumber { get; set; }
        public bool SentToBackendSystem { get; set; }
        public string BOMXML { get; set; }
        public bool PricingComplete { get; set; }
        public Guid BackorderSource { get; set; }
        /// <summary>
        /// HasCustomerPriceOverride compares this with CustomerPrice; as a double it defaults to 0
        /// on a new line.
        /// </summary>
        public double OriginalCustomerPrice { get; set; }
        public float FrameHeight { get; set; }
        public float FrameWidth { get; set; }
        public bool ExtendedInstallWarranty { get; set; }
        public bool PKExtendedInstallWarranty { get; set; }
        public bool IsRemake { get; set; }
        public string OriginalOrderNumber { get; set; }
        /// <summary>
        /// These six flags all start with SpecialOrder, so any one of them set true makes
        /// HasSpecialOrderData true.
        /// </summary>
        public bool SpecialOrderGlass { get; set; }
        public bool SpecialOrderWoodType { get; set; }
        public bool SpecialOrderSize { get; set; }
        public bool SpecialOrderGrilles { get; set; }
        public bool SpecialOrderAccessory { get; set; }
        public bool SpecialOrderOther { get; set; }
        /// <summary>
        /// Nullable int: even when set it boxes to an int, which matches none of
        /// HasSpecialOrderData's tests, so it never counts there.
        /// </summary>
        public int? SpecialOrderLeadTime { get; set; }
        public CustomerPricingOptions CustomerPricingOption { get; set; }
    }
}
