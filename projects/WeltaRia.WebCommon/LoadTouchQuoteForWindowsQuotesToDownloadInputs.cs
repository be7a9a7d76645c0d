/*
 * Carries a user ID and the quotes the caller already has, each a quote ID with its last server
 * update time, and converts them to and from XML. The document has a root named i with a UserID
 * attribute and KnownQuote children under a KnownQuotes element. The string constructor parses
 * what GetSerialization writes, using the same fixed invariant timestamp format on both sides.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.IO;
using System.Globalization;

namespace WeltaRia.WebCommon
{
    public class LoadTouchQuoteForWindowsQuotesToDownloadInputs
    {
        #region Instance Fields

            public Guid UserID;

            /// <summary>
            /// Item1 is the quote ID and Item2 its last server update time.
            /// </summary>
            public List<Tuple<Guid, DateTime>> KnownQuotes;

        #endregion

        #region Constructor(s)

            public LoadTouchQuoteForWindowsQuotesToDownloadInputs()
            {
                // The list always starts empty, so parsing appends to it and an empty
                // serialization yields an empty list.
                KnownQuotes = new List<Tuple<Guid, DateTime>>();
            }

            public LoadTouchQuoteForWindowsQuotesToDownloadInputs(String Serialization) :
                this()
            {
                // A null or empty string leaves UserID at Guid.Empty.
                if (!String.IsNullOrEmpty(Serialization))
                {
                    // Create our XMLDOM-compliant document from the XML
                    XmlDocument x = new XmlDocument();
                    x.XmlResolver = null;
                    x.LoadXml(Serialization);

                    // Get the UserID.
                    UserID = new Guid(x.DocumentElement.Attributes["UserID"].Value);

                    // Load the known quotes
                    foreach (XmlNode n in x.DocumentElement.ChildNodes)
                    {
                        if (n.NodeType == XmlNodeType.Element && n.Name == "KnownQuotes")
                        {
                            foreach (XmlNode innerNode in n.ChildNodes)
                            {
                                if (innerNode.NodeType == XmlNodeType.Element && innerNode.Name == "KnownQuote")
                                {
                                    // Both attributes are required on each KnownQuote, and
                                    // ParseExact rejects any timestamp not in exactly the written
                                    // format.
                                    Guid quoteID = new Guid(innerNode.Attributes["QuoteID"].Value);
                                    DateTime lastServerUpdate = DateTime.ParseExact(innerNode.Attributes["LastServerUpdate"].Value, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
                                    KnownQuotes.Add(new Tuple<Guid, DateTime>(quoteID, lastServerUpdate));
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
            XmlWriter.WriteStartElement("i"); //i = input

            // User ID
            XmlWriter.WriteAttributeString("UserID", this.UserID.ToString());

            // Known quotes
            XmlWriter.WriteStartElement("KnownQuotes");
            // A null list still produces an empty KnownQuotes element.
            if (this.KnownQuotes != null)
            {
                foreach (Tuple<Guid, DateTime> quote in this.KnownQuotes)
                {
                    XmlWriter.WriteStartElement("KnownQuote");

                    XmlWriter.WriteAttributeString("QuoteID", quote.Item1.ToString());
                    // The format keeps whole seconds only, so fractional seconds and the
                    // DateTimeKind are lost on a round trip; parsed values come back with an
                    // unspecified kind.
                    XmlWriter.WriteAttributeString("LastServerUpdate", quote.Item2.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));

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
