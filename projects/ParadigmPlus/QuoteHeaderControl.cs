using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;
using TormeVex.NameValue;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ClientApplication
{
    /// <summary>
    /// The standard quote header control (written from Form1's copy, which builds it in
    /// the background for a quote): the quote header's fields (QuoteHeaderData/QuoteHeader's elements
    /// that carry a Value, as the programming points read them) as name/value pairs, written back by
    /// AcquireDirtyData. Nothing says which fields a copy or a PK update resets, nor where the
    /// client's discount is kept (-1: none).
    /// </summary>
    public class QuoteHeaderControl : UserControl
    {
        public clsQuotation Quote { get; private set; }

        /// <summary>The header's fields, which the configurator's security reads too.</summary>
        public List<clsNameValue> ConfiguratorValues { get; } = new List<clsNameValue>();

        public float CustomerDiscount
        {
            get { return -1; }
        }

        /// <summary>Shows the quote's header; the number of the user's clients is not read.</summary>
        public void UpdateQuoteHeader(clsQuotation quote, int clientCount)
        {
            Quote = quote;
            ConfiguratorValues.Clear();
            if (string.IsNullOrEmpty(quote.QuoteHeader?.QuoteHeaderXML))
                return;
            XmlDocument header = new XmlDocument { XmlResolver = null };
            header.LoadXml(quote.QuoteHeader.QuoteHeaderXML);
            foreach (XmlElement field in header.DocumentElement.SelectNodes("QuoteHeaderData/QuoteHeader/*[@Value]"))
                ConfiguratorValues.Add(new clsNameValue(field.Name, field.GetAttribute("Value")));
        }

        public void UpdateQuoteForCopy()
        {
        }

        public void UpdateQuoteForPK()
        {
        }

        /// <summary>Writes the header's fields back into the quote's header XML.</summary>
        public void AcquireDirtyData()
        {
            if (ConfiguratorValues.Count == 0)
                return;
            XmlDocument header = new XmlDocument { XmlResolver = null };
            header.LoadXml(Quote.QuoteHeader.QuoteHeaderXML);
            XmlElement fields = (XmlElement)header.DocumentElement.SelectSingleNode("QuoteHeaderData/QuoteHeader");
            foreach (clsNameValue field in ConfiguratorValues)
                (fields[field.Name] ?? (XmlElement)fields.AppendChild(header.CreateElement(field.Name))).SetAttribute("Value", field.Value);
            Quote.QuoteHeader.QuoteHeaderXML = header.DocumentElement.OuterXml;
        }
    }

    /// <summary>The quote logic Form1 hands its background header controls to.</summary>
    public class QuoteBusinessLogic
    {
        /// <summary>
        /// Header control 1 shows the quote's header as it is now (the programming points may have
        /// changed it; made anew for another quote); control 2, a customer's
        /// own header control, is handed in by no caller, so it stays as it is. The other arguments
        /// are not read.
        /// </summary>
        public void CreateAndUpdateQuoteHeaderControl(clsQuotation quote, bool forCopy, ref QuoteHeaderControl control1, ref QuoteHeaderControl control2,
            QuoteControl quoteControl, clsApplicationObject appObject, AProgrammingPoints programmingPoints, object contacts, Form owner)
        {
            if (control1 == null || control1.Quote != quote)
            {
                control1?.Dispose();
                control1 = new QuoteHeaderControl();
            }
            control1.UpdateQuoteHeader(quote, 0);
        }
    }
}
