using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;

namespace TormeVex.Invoicing
{
    /// <summary>An invoice of a sales order: its number, client, date and the credit memos applied to it.</summary>
    public class Invoice
    {
        public int InvoiceID { get; set; }
        public int InvoiceNumber { get; set; }
        public Guid ClientID { get; set; }
        public Guid QuoteID { get; set; }
        public string SalesOrderNumber { get; set; } = string.Empty;
        public DateTime InvoiceDate { get; set; }
        public double SubTotal { get; set; }
        public double GrandTotal { get; set; }
        public CreditMemoItemCollection CreditMemos { get; set; } = new CreditMemoItemCollection();

        // What the invoicing screens show and compute: the parties, the terms, the line items, the
        // charges of this invoice and the totals of the sales order and of its earlier invoices.
        public TormeVex.Quotation.AddressInfo BillTo { get; set; } = new TormeVex.Quotation.AddressInfo();
        public TormeVex.Quotation.AddressInfo ShipTo { get; set; } = new TormeVex.Quotation.AddressInfo();
        public string SalesPersonName { get; set; } = string.Empty;
        public string PurchaseOrderNumber { get; set; } = string.Empty;
        public string ShippingMethod { get; set; } = string.Empty;
        public string FOB { get; set; } = string.Empty;
        public string PayTerms { get; set; } = string.Empty;
        public string PayTermsCode { get; set; } = string.Empty;
        public string CurrencyName { get; set; } = string.Empty;
        public string Memo { get; set; } = string.Empty;
        public string ExtraData { get; set; } = string.Empty;
        public int InvoiceMethod { get; set; }
        public DateTime LatestShipDate { get; set; }
        public bool Printed { get; set; }
        public bool HasBeenSaved { get; set; }
        public bool HasExistingInvoice { get; set; }
        public bool StatusCreditMemos { get; set; }
        public LIOrderList LineItems { get; set; } = new LIOrderList();
        public List<InsuranceCharge> InsuranceCharges { get; set; } = new List<InsuranceCharge>();
        public List<SetupCharge> SetupCharges { get; set; } = new List<SetupCharge>();

        public double Tax1 { get; set; }
        public double Tax2 { get; set; }
        public double FreightCharges { get; set; }
        public double LaborCharges { get; set; }
        public double MiscCharges { get; set; }
        public double Packaging { get; set; }
        public double ShippingAndHandlingCharges { get; set; }
        public double ExtraCharges { get; set; }
        public double InstallCharges { get; set; }
        public double InvoicedSetupCharges { get; set; }
        public double SetupChargesInThisInvoice { get; set; }
        public double TotalSetupCharges { get; set; }
        public double Credits { get; set; }
        public decimal Discount { get; set; }
        public decimal CashDeposits { get; set; }
        public decimal RetentionCharges { get; set; }
        public decimal Surtax { get; set; }
        public decimal SurtaxLimit { get; set; }
        public decimal SurtaxRate { get; set; }
        public decimal InvoicedSurtax { get; set; }
        public decimal TotalSurtax { get; set; }

        public decimal TotalCustomerDiscount { get; set; }
        public decimal TotalDealerDiscount { get; set; }
        public double TotalDealerMiscCharges { get; set; }
        public double TotalDealerPackaging { get; set; }
        public double TotalDealerShippingAndHandling { get; set; }
        public double TotalDealerTax1 { get; set; }
        public double TotalDealerTax2 { get; set; }
        public bool TotalDealerTax1IsOverridden { get; set; }
        public bool TotalDealerTax2IsOverridden { get; set; }
        public double TotalDealerSalesOrderInstallationCharges { get; set; }
        public double TotalCustomerSalesOrderInstallationCharges { get; set; }
        public decimal TotalSalesOrderCashDeposits { get; set; }
        public double TotalSalesOrderCustomerInsuranceCharges { get; set; }
        public double TotalSalesOrderCustomerTax1 { get; set; }
        public double TotalSalesOrderCustomerTax2 { get; set; }
        public double TotalSalesOrderFreightCharges { get; set; }
        public double TotalSalesOrderLaborCharges { get; set; }
        public decimal TotalInvoicedCashDeposits { get; set; }
        public double TotalInvoicedCustomerInsuranceCharges { get; set; }
        public decimal TotalInvoicedDiscount { get; set; }
        public double TotalInvoicedFreightCharges { get; set; }
        public double TotalInvoicedInstallCharges { get; set; }
        public double TotalInvoicedLaborCharges { get; set; }
        public double TotalInvoicedMiscCharges { get; set; }
        public double TotalInvoicedPackagingCharges { get; set; }
        public double TotalInvoicedSalesTax1 { get; set; }
        public double TotalInvoicedSalesTax2 { get; set; }

        /// <summary>The invoice as report data: an "Invoice" element with its fields and credit memos.</summary>
        public string GenerateXML()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            writer.WriteStartElement("Invoice");
            writer.WriteElementString("InvoiceID", InvoiceID.ToString());
            writer.WriteElementString("InvoiceNumber", InvoiceNumber.ToString());
            writer.WriteElementString("ClientID", ClientID.ToString());
            writer.WriteElementString("QuoteID", QuoteID.ToString());
            writer.WriteElementString("SalesOrderNumber", SalesOrderNumber ?? string.Empty);
            writer.WriteElementString("InvoiceDate", InvoiceDate.ToShortDateString());
            writer.WriteElementString("SubTotal", SubTotal.ToString("N"));
            writer.WriteElementString("GrandTotal", GrandTotal.ToString("N"));
            writer.WriteStartElement("CreditMemos");
            foreach (CreditMemoItem memo in CreditMemos)
            {
                writer.WriteStartElement("CreditMemo");
                writer.WriteElementString("OrderNumber", memo.OrderNumber ?? string.Empty);
                writer.WriteElementString("Description", memo.Description ?? string.Empty);
                writer.WriteElementString("Amount", memo.Amount.ToString("N"));
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.Flush();
            writer.Close();
            return sb.ToString();
        }
    }
}
