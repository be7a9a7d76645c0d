/*
 * Carries a list of quote IDs and converts it to and from XML: a root named i holding a Quotes
 * element, with one Quote element per ID carrying a QuoteID attribute. The string constructor
 * reads what GetSerialization writes and keeps the list order.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.IO;

namespace WeltaRia.WebCommon
{
    public class LoadTouchQuoteForWindowsQuotesToDownloadOutputs
    {
        #region Instance Fields

            public List<Guid> QuoteIDs;

        #endregion

        #region Constructor(s)

            public LoadTouchQuoteForWindowsQuotesToDownloadOutputs()
            {
                // Starts empty so parsing can append, and a null or empty serialization yields no
                // IDs.
                this.QuoteIDs = new List<Guid>();
            }

            public LoadTouchQuoteForWindowsQuotesToDownloadOutputs(String Serialization) :
                this()
            {
                if (!String.IsNullOrEmpty(Serialization))
                {
                    // Create our XMLDOM-compliant document from the XML
                    XmlDocument x = new XmlDocument();
                    x.XmlResolver = null;
                    x.LoadXml(Serialization);

                    // Load the quote IDs
                    foreach (XmlNode n in x.DocumentElement.ChildNodes)
                    {
                        // Only element children named Quotes, and Quote elements inside them, are
                        // read; other nodes are skipped, and if there are several Quotes elements,
                        // all of them contribute.
                        if (n.NodeType == XmlNodeType.Element && n.Name == "Quotes")
                        {
                            foreach (XmlNode innerNode in n.ChildNodes)
                            {
                                if (innerNode.NodeType == XmlNodeType.Element && innerNode.Name == "Quote")
                                {
                                    // QuoteID is required on each Quote element and must be a
                                    // valid GUID.
                                    this.QuoteIDs.Add(new Guid(innerNode.Attributes["QuoteID"].Value));
                                }
                            }
                        }
                    }
                }
            }

        #endregion

        public String GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;
            settings.OmitXmlDeclaration = true;
            XmlWriter XmlWriter = XmlWriter.Create(sb, settings);

            // Root Element
            XmlWriter.WriteStartElement("i");

            // Quote IDs
            XmlWriter.WriteStartElement("Quotes");
            // A null list still writes an empty Quotes element.
            if (this.QuoteIDs != null)
            {
                foreach (Guid quoteID in this.QuoteIDs)
                {
                    XmlWriter.WriteStartElement("Quote");

                    XmlWriter.WriteAttributeString("QuoteID", quoteID.ToString());

                    XmlWriter.WriteEndElement();
                }
            }
            XmlWriter.WriteEndElement();

            // Close root element
            XmlWriter.WriteEndElement();

            // Flush the XML
            XmlWriter.Flush();
            XmlWriter.Close();

            // Return our serialization string
            return (sb.ToString());
        }
    }
}
