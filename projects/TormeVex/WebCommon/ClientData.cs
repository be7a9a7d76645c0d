/*
 * Holds one client's account record as settable properties: billing address, credit, tax and
 * markup settings, EDI and integration settings, contacts and two-step company data. Every
 * property except ExtraFields is an auto-property without an initializer. Reference properties
 * therefore start null, and value properties start at their defaults: 0, false, Guid.Empty or
 * DateTime.MinValue. The nested ClientStatus enum numbers Active 0 and Inactive 1 by declaration
 * order.
 */
using System;
using System.Collections.Generic;
namespace WeltaRia.WebCommon
{
    public class ClientData
    {
        public enum ClientStatus
        {
            Active,
            Inactive
        }

        /// <summary>The client's extra fields 1 to 25 (index 0 to 24).</summary>
        public string[] ExtraFields { get; set; } = new string[25];
        /// <summary>
        /// The enum CurrencyCode and the int CurrencyID are separate properties, and nothing here
        /// keeps them consistent with each other.
        /// </summary>
        public TormeVex.CurrencyCodeTypes CurrencyCode { get; set; }
        public double CreditBalance { get; set; }

        public string CreditCardNumber { get; set; }
        public bool Installation { get; set; }

        public int InvoiceMethod { get; set; }
        public int OrderAckType { get; set; }
        public string BillCounty { get; set; }
        /// <summary>
        /// Status is a plain int rather than ClientStatus, so any number can be stored here. Cast
        /// to compare it with Active (0) or Inactive (1).
        /// </summary>
        public int Status { get; set; }
        public Guid ClientID { get; set; }
        public string ClientName { get; set; }
        public string BillTo { get; set; }
        public string BillName { get; set; }
        public string BillAddress1 { get; set; }
        public string BillAddress2 { get; set; }
        public string BillAddress3 { get; set; }
        public string BillCity { get; set; }
        public string BillState { get; set; }
        public string BillZip { get; set; }
        public string BillCountry { get; set; }
        public string BillPhone { get; set; }
        public string BillMobilePhone { get; set; }
        public string BillFax { get; set; }
        public string IntegrationID { get; set; }
        public string ExtraData { get; set; }
        /// <summary>
        /// These markup limits are float, while TwoStepCompanyData keeps its limits as decimal.
        /// Copying between them therefore needs an explicit conversion.
        /// </summary>
        public float MinMarkupPct { get; set; }
        public float MaxMarkupPct { get; set; }
        public float MinMarkupAmt { get; set; }
        public float MaxMarkupAmt { get; set; }
        public double Tax1 { get; set; }
        public double Tax2 { get; set; }
        public string clientSecurityXML { get; set; }
        public string Comment { get; set; }
        public string ClientTerms { get; set; }
        public bool CreditHold { get; set; }
        public bool PrepayStatus { get; set; }
        public bool NeedsAttention { get; set; }
        public bool UsedForTesting { get; set; }
        public bool AutomaticOrderHold { get; set; }
        /// <summary>
        /// Holds a plain count with no unit given here. It defaults to 0, like every other int in
        /// this class.
        /// </summary>
        public int AutomaticOrderHoldDuration { get; set; }
        public double CreditLimit { get; set; }
        public bool ClientHasCreditLimit { get; set; }
        public int ProductionPriority { get; set; }
        public string Email { get; set; }
        public int MarkupType { get; set; }
        public bool UseShipToFax { get; set; }
        public int ClientTaxCodeID { get; set; }
        /// <summary>
        /// Stays Guid.Empty until assigned. Nothing here checks it against any ClientShipData ID.
        /// </summary>
        public Guid DefaultShipAddressID { get; set; }
        public float CustomUpcharge { get; set; }
        public int ReleaseScreensOption { get; set; }
        public bool RequireQuoteVerification { get; set; }
        public bool ContractAdjustments { get; set; }
        public bool PORequired { get; set; }
        public int CurrencyID { get; set; }
        public int DealerClientType { get; set; }
        public int CreditCardType { get; set; }
        public string CreditCardExpirationDate { get; set; }
        public string CreditCardNameOnCard { get; set; }
        public string CreditCardStreetAddress { get; set; }
        public string CreditCardZipCode { get; set; }
        public bool UseCustomerListPriceCodes { get; set; }
        /// <summary>
        /// DateTime.MinValue until assigned, so test for that before treating it as a real update
        /// time.
        /// </summary>
        public DateTime LastPricingUpdate { get; set; }
        public double QuoteClientMarkupSetupCharge { get; set; }
        public int SalesTerritoryID { get; set; }
        public string IntegrationGroup { get; set; }
        public Guid SalesRepID { get; set; }
        public string SerializedQuotingPreferences { get; set; }
        /// <summary>
        /// BrandIDs, WarrantyIDs, ClientContacts and Company have no initializers, so they are null
        /// on a new instance. Check or assign them before iterating or adding.
        /// </summary>
        public List<int> BrandIDs { get; set; }
        public List<int> WarrantyIDs { get; set; }
        public ClientContactList ClientContacts { get; set; }
        public bool RequiresRetention { get; set; }
        public float DefaultRetentionPct { get; set; }
        public int DefaultHeldItemDeliveryMethod { get; set; }
        public int RetentionBillDateTimespan { get; set; }
        public string InvoiceEDIAssembly { get; set; }
        public string InvoiceEDIClass { get; set; }
        public string InvoiceEDIPath { get; set; }
        public string OrderAckEDIAssembly { get; set; }
        public string OrderAckEDIClass { get; set; }
        public string OrderAckEDIDirectory { get; set; }
        public string OrderIntegrationAssembly { get; set; }
        public string OrderIntegrationClass { get; set; }
        public string OrderIntegrationCaption { get; set; }
        public bool TwoStep { get; set; }
        /// <summary>
        /// Guid.Empty when no parent has been set.
        /// </summary>
        public Guid ParentID { get; set; }
        public bool AutoInvoice { get; set; }
        public bool AutoSendInvoice { get; set; }
        public bool AllowTwoStepCompanyDiscounts { get; set; }
        /// <summary>
        /// A TwoStepCompanyDataList, so a client can carry several company entries, each with its
        /// own discount list.
        /// </summary>
        public TwoStepCompanyDataList Company { get; set; }
        public bool EnableAutoGenerateSentQuoteXMLFile { get; set; }
        public bool AutoAddNewBrands { get; set; }

    }
}
