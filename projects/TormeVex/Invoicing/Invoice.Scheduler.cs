/*
 * Holds the invoice's editable state for the scheduler's screens as plain settable properties,
 * with no logic except ToString. The XmlInclude attributes let XmlSerializer write the LIOrder and
 * CreditMemoItem objects held in the untyped ArrayList collections LineItems and CreditMemos,
 * whose item types it could not otherwise resolve. The charge, total and already-invoiced groups
 * are only data here: nothing in the class ties them together or keeps them consistent, so callers
 * set each group themselves.
 */
using System;
using System.Collections.Generic;

namespace TormeVex.Invoicing
{
    /// <summary>
    /// The invoice as the scheduler's invoicing screens edit it: its addresses and terms, its line
    /// orders, what this invoice charges, and the sales order's totals and what earlier invoices
    /// already billed of them (the screens work out what is left).
    /// </summary>
    [System.Xml.Serialization.XmlInclude(typeof(LIOrder)), System.Xml.Serialization.XmlInclude(typeof(CreditMemoItem))]
    public partial class Invoice : IPrintableInvoice
    {
        /// <summary>
        /// These are status flags set by callers; the class itself reads none of them.
        /// </summary>
        public bool HasBeenSaved { get; set; }
        public bool HasExistingInvoice { get; set; }
        public bool Printed { get; set; }
        public bool StatusCreditMemos { get; set; }
        /// <summary>
        /// BillTo and ShipTo start as empty addresses rather than null, so screens can set their
        /// fields without a null check.
        /// </summary>
        public InvoiceAddress BillTo { get; set; } = new InvoiceAddress();
        public InvoiceAddress ShipTo { get; set; } = new InvoiceAddress();
        public string PurchaseOrderNumber { get; set; } = string.Empty;
        public string SalesPersonName { get; set; } = string.Empty;
        public string ShippingMethod { get; set; } = string.Empty;
        public string FOB { get; set; } = string.Empty;
        public string PayTerms { get; set; } = string.Empty;
        public string PayTermsCode { get; set; } = string.Empty;
        public string CurrencyName { get; set; } = string.Empty;
        /// <summary>
        /// Memo has no initializer, so unlike the other strings here it is null until set.
        /// </summary>
        public string Memo { get; set; }
        public string ExtraData { get; set; } = string.Empty;
        public int InvoiceMethod { get; set; }
        public DateTime LatestShipDate { get; set; }
        /// <summary>
        /// LineItems is an ArrayList of LIOrder. Its typed indexer casts each item on read, so any
        /// other object added through Add throws when read back.
        /// </summary>
        public LIOrderCollection LineItems { get; set; } = new LIOrderCollection();
        /// <summary>The order's setup and insurance charges (AppliedToInvoice: this invoice bills it); saved by ID, not in the invoice's XML.</summary>
        [System.Xml.Serialization.XmlIgnore]
        public List<SetupCharge> SetupCharges { get; set; } = new List<SetupCharge>();
        [System.Xml.Serialization.XmlIgnore]
        public List<InsuranceCharge> InsuranceCharges { get; set; } = new List<InsuranceCharge>();

        // This invoice's charges.
        public double Tax1 { get; set; }
        /// <summary>
        /// Types are mixed here: the taxes, credits and most charges are double, while
        /// CashDeposits, Discount, Surtax and InstallCharges are decimal, so any sum across them
        /// needs an explicit cast.
        /// </summary>
        public double Tax2 { get; set; }
        public double Credits { get; set; }
        public decimal CashDeposits { get; set; }
        public decimal Discount { get; set; }
        public decimal Surtax { get; set; }
        public double MiscCharges { get; set; }
        public double Packaging { get; set; }
        public double ShippingAndHandlingCharges { get; set; }
        public double FreightCharges { get; set; }
        public double LaborCharges { get; set; }
        public double ExtraCharges { get; set; }
        public double RetentionCharges { get; set; }
        public decimal InstallCharges { get; set; }
        /// <summary>
        /// This is a single stored total, kept apart from the SetupCharges list; nothing here
        /// recomputes it from that list.
        /// </summary>
        public double SetupChargesInThisInvoice { get; set; }

        // The sales order's totals.
        public decimal SurtaxRate { get; set; }
        /// <summary>
        /// The surtax rate, limit and total are stored as given; this class neither works out a
        /// surtax from the rate nor caps one by the limit.
        /// </summary>
        public decimal SurtaxLimit { get; set; }
        public decimal TotalSurtax { get; set; }
        public double TotalDealerTax1 { get; set; }
        public double TotalDealerTax2 { get; set; }
        /// <summary>
        /// These flags pair with TotalDealerTax1 and TotalDealerTax2, and nothing here changes
        /// those totals based on them.
        /// </summary>
        public bool TotalDealerTax1IsOverridden { get; set; }
        public bool TotalDealerTax2IsOverridden { get; set; }
        public decimal TotalDealerDiscount { get; set; }
        public decimal TotalCustomerDiscount { get; set; }
        public double TotalDealerMiscCharges { get; set; }
        public double TotalDealerPackaging { get; set; }
        public double TotalDealerShippingAndHandling { get; set; }
        public double TotalSetupCharges { get; set; }
        /// <summary>
        /// The installation totals keep dealer and customer amounts apart.
        /// </summary>
        public decimal TotalDealerSalesOrderInstallationCharges { get; set; }
        public decimal TotalCustomerSalesOrderInstallationCharges { get; set; }
        public double TotalSalesOrderCustomerTax1 { get; set; }
        public double TotalSalesOrderCustomerTax2 { get; set; }
        public double TotalSalesOrderFreightCharges { get; set; }
        public double TotalSalesOrderLaborCharges { get; set; }
        public decimal TotalSalesOrderCashDeposits { get; set; }
        public double TotalSalesOrderCustomerInsuranceCharges { get; set; }

        // What earlier invoices billed of them.
        public double TotalInvoicedSalesTax1 { get; set; }
        public double TotalInvoicedSalesTax2 { get; set; }
        public decimal TotalInvoicedDiscount { get; set; }
        public double TotalInvoicedMiscCharges { get; set; }
        public double TotalInvoicedPackagingCharges { get; set; }
        public double TotalInvoicedFreightCharges { get; set; }
        public double TotalInvoicedLaborCharges { get; set; }
        public decimal TotalInvoicedCashDeposits { get; set; }
        public decimal TotalInvoicedInstallCharges { get; set; }
        public double TotalInvoicedCustomerInsuranceCharges { get; set; }
        public double InvoicedSetupCharges { get; set; }
        public decimal InvoicedSurtax { get; set; }

        /// <summary>The invoice number, as the invoice lists show it.</summary>
        public override string ToString()
        {
            // InvoiceNumber is declared in the other part of the class and starts as an empty
            // string, so a new invoice shows as blank rather than null.
            return InvoiceNumber;
        }
    }

    /// <summary>A bill-to or ship-to address of an invoice.</summary>
    public class InvoiceAddress
    {
        /// <summary>
        /// Every field starts empty, so an address holds no null strings unless a caller assigns
        /// one.
        /// </summary>
        public string Name { get; set; } = string.Empty;
        public string Address1 { get; set; } = string.Empty;
        public string Address2 { get; set; } = string.Empty;
        public string Address3 { get; set; } = string.Empty;
        public string City { get; set; } = string.Empty;
        public string State { get; set; } = string.Empty;
        public string ZipCode { get; set; } = string.Empty;
        public string Phone { get; set; } = string.Empty;
        public string Fax { get; set; } = string.Empty;
    }
}
