/*
 * Holds an invoice's identity and totals. GenerateXML writes them into an XML string for reports,
 * along with each credit memo's order number, description and amount. It reads only this part's
 * fields and CreditMemos, building the text in memory.
 */
using System;
using System.Text;
using System.Xml;

namespace TormeVex.Invoicing
{
    /// <summary>An invoice of a sales order: its number, client, date and the credit memos applied to it.</summary>
    public partial class Invoice
    {
        public Guid InvoiceID { get; set; }
        public string InvoiceNumber { get; set; } = string.Empty;
        public Guid ClientID { get; set; }
        public Guid QuoteID { get; set; }
        public string SalesOrderNumber { get; set; } = string.Empty;
        public DateTime InvoiceDate { get; set; }
        public double SubTotal { get; set; }
        public double GrandTotal { get; set; }
        public CreditMemoItemCollection CreditMemos { get; set; } = new CreditMemoItemCollection();

        /// <summary>The invoice as report data: an "Invoice" element with its fields and credit memos.</summary>
        public string GenerateXML()
        {
            // The writer fills this builder, and its text is complete only after the writer is
            // flushed and closed at the end.
            StringBuilder sb = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            writer.WriteStartElement("Invoice");
            writer.WriteElementString("InvoiceID", InvoiceID.ToString());
            // A null string is replaced with an empty one, so the element is still written, empty.
            writer.WriteElementString("InvoiceNumber", InvoiceNumber ?? string.Empty);
            writer.WriteElementString("ClientID", ClientID.ToString());
            writer.WriteElementString("QuoteID", QuoteID.ToString());
            writer.WriteElementString("SalesOrderNumber", SalesOrderNumber ?? string.Empty);
            // The date and the numbers use the current culture; "N" adds group separators and two
            // decimals, so 1234.5 becomes 1,234.50 under English (US).
            writer.WriteElementString("InvoiceDate", InvoiceDate.ToShortDateString());
            writer.WriteElementString("SubTotal", SubTotal.ToString("N"));
            writer.WriteElementString("GrandTotal", GrandTotal.ToString("N"));
            writer.WriteStartElement("CreditMemos");
            // The foreach casts each ArrayList item to CreditMemoItem, so any other object in the
            // list throws; the memo's other fields are not written.
            foreach (CreditMemoItem memo in CreditMemos)
            {
                writer.WriteStartElement("CreditMemo");
                writer.WriteElementString("OrderNumber", memo.OrderNumber ?? string.Empty);
                writer.WriteElementString("Description", memo.Description ?? string.Empty);
                writer.WriteElementString("Amount", memo.Amount.ToString("N"));
                writer.WriteEndElement();
            }
            // This closes CreditMemos and the next line closes Invoice, matching the order in
            // which they were started.
            writer.WriteEndElement();
            writer.WriteEndElement();
            writer.Flush();
            writer.Close();
            return sb.ToString();
        }
    }
}
