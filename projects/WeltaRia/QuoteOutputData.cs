using System;
using System.IO;
using System.Xml;

namespace WeltaRia
{
    /// <summary>
    /// What the remoting host tells a vendor system when a quote it asked for is closed (its
    /// QuoteClosed event): the quote processed, its serialization, whether it has changes to
    /// upload, and, for a background upload, that it finished and the server's last update.
    /// </summary>
    public class QuoteOutputData
    {
        public Guid ProcessedQuoteID { get; set; }
        public string QuoteXML { get; set; }
        public bool QuoteIsDirty { get; set; }
        public bool BackgroundProcessingComplete { get; set; }
        public DateTime LastServerUpdate { get; set; }

        /// <summary>A QuoteOutput element with these values as attributes and the quote's XML as its text.</summary>
        public string GetSerialization()
        {
            StringWriter oText = new StringWriter();
            using (XmlWriter oWriter = XmlWriter.Create(oText, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                oWriter.WriteStartElement("QuoteOutput");
                oWriter.WriteAttributeString("ProcessedQuoteID", ProcessedQuoteID.ToString());
                oWriter.WriteAttributeString("QuoteIsDirty", XmlConvert.ToString(QuoteIsDirty));
                oWriter.WriteAttributeString("BackgroundProcessingComplete", XmlConvert.ToString(BackgroundProcessingComplete));
                oWriter.WriteAttributeString("LastServerUpdate", XmlConvert.ToString(LastServerUpdate, XmlDateTimeSerializationMode.RoundtripKind));
                oWriter.WriteString(QuoteXML ?? string.Empty);
                oWriter.WriteEndElement();
            }
            return oText.ToString();
        }
    }
}
