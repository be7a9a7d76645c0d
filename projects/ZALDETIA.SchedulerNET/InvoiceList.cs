/*
 * List of invoices with an indexer typed to Invoice and a GenerateXML method. That method wraps
 * the XML of every invoice, in list order, inside one InvoiceList root element.
 */
using TormeVex;
using System.Collections.Generic;
using System.Text;
using System.Xml;

namespace ZALDETIA.SchedulerNET
{
    public class InvoiceList : List<TormeVex.Invoicing.Invoice>
    {
        public new TormeVex.Invoicing.Invoice this[int index]
        {
            get
            {
                return (TormeVex.Invoicing.Invoice)base[index];
            }
            set
            {
                base[index] = value;
            }
        }

        public string GenerateXML()
        {
            StringBuilder serialStr = new StringBuilder();
            // The writer fills serialStr, and the text is read only after Flush and Close. Reading
            // it earlier could miss buffered output.
            XmlWriter Writer = XmlWriter.Create(serialStr, XmlSettingHelper.GetSettings());

            Writer.WriteStartElement("InvoiceList");
            for (int i = 0; i < this.Count; ++i)
            {
                // WriteRaw inserts the text as it is, without escaping or checking, so each
                // invoice's GenerateXML must return a well-formed element fragment or the whole
                // document is malformed.
                Writer.WriteRaw(this[i].GenerateXML());
            }
            Writer.WriteEndElement();

            Writer.Flush();
            Writer.Close();

            return serialStr.ToString();
        }

    }
}
