/*
 * Is the root of the quote tree: the quote holds LineItemMasters, each master holds LineItems, and
 * each line item holds ChildLineItems. Payments, custom fields and the header values sit at this
 * level. GetSerialization hands the whole tree to XmlSerializer, which walks every public
 * read/write property and list down through the nesting. The result is a single XML string.
 */
using System;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace ZALDETIA.DealerIntegration.Framework
{
    /// <summary>The quote as a dealer integration takes it: header, totals, payments and line item masters.</summary>
    public class StandardQuote
    {
        /// <summary>The extra fields the server data access adds for the dealer.</summary>
        public AdditionalFieldList AdditionalFields { get; set; } = new AdditionalFieldList();

        public Guid QuoteID { get; set; }
        public Guid UserID { get; set; }
        public string ApplicationName { get; set; }
        public Guid ClientID { get; set; }
        public int ProjectID { get; set; }
        public string QuoteNumber { get; set; }
        /// <summary>
        /// This and the two XML strings below are plain strings, so XmlSerializer escapes their
        /// markup as text instead of nesting it as elements.
        /// </summary>
        public string QuoteHeaderXML { get; set; }
        public string ContactXML { get; set; }
        public string ProjectOwnerXML { get; set; }
        public string ClientIntegrationID { get; set; }
        public string ClientName { get; set; }
        public string CurrencyName { get; set; }
        public string UserName { get; set; }
        public string TaxCode { get; set; }
        public string ShippingBranch { get; set; }
        public string ShippingMethod { get; set; }
        public string ShippingZone { get; set; }
        public string IntegrationID { get; set; }
        public string PayTermsCode { get; set; }
        public string PONumber { get; set; }
        public string DealerPONumber { get; set; }
        public string ProjectName { get; set; }
        public string QuoteName { get; set; }
        public string SalesRepCode { get; set; }
        public DateTime CreationDate { get; set; }
        public DateTime OrderDate { get; set; }
        public DateTime ShipDate { get; set; }
        public DateTime RequestDate { get; set; }
        public DateTime LastServerUpdate { get; set; }
        public int Status { get; set; }
        public double TotalSalesTax { get; set; }
        public double TotalFreightCharges { get; set; }
        public double DealerGrandTotal { get; set; }
        public double CustomerGrandTotal { get; set; }
        public double TotalListPrice { get; set; }
        public AdditionalFieldList QuoteCustomFields { get; set; } = new AdditionalFieldList();
        public StandardQuotePaymentList QuotePayments { get; set; } = new StandardQuotePaymentList();
        public StandardLineItemMasterList LineItemMasters { get; set; } = new StandardLineItemMasterList();

        /// <summary>The quote as XML (root StandardQuote), without an XML declaration, so it can be saved in any encoding.</summary>
        public string GetSerialization()
        {
            StringBuilder oXml = new StringBuilder();
            // The using block disposes the writer, which flushes any buffered output into oXml.
            // The ToString call therefore has to come after the block.
            using (XmlWriter oWriter = XmlWriter.Create(oXml, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                // For this constructor overload .NET caches the generated serialization code, so
                // calling GetSerialization repeatedly does not regenerate it.
                new XmlSerializer(typeof(StandardQuote)).Serialize(oWriter, this);
            }
            return oXml.ToString();
        }
    }
}
