/*
 * Reads one field value out of quote header XML (and, separately, notes XML) by a backend name,
 * trying a chain of lookups from a direct XPath down to older nested layouts. The string, Guid and
 * string-ID overloads either parse the XML on every call or reuse a parsed XmlDocument cached per
 * quote ID in MemoryCache.Default, and all of them funnel into the XmlDocument overload. The
 * ...ByXML wrappers turn empty input into "None", while parse and lookup failures in the
 * string-based paths come back as an empty string.
 */
using System;
using System.Xml;
using System.Runtime.Caching;

namespace ZALDETIA.SchedulerNET
{
    public static class QuoteHeaderUtilities
    {
        /// <summary>
        /// Get a Notes field value from a Notes Xml node.
        /// </summary>
        /// <param name="notesXML"></param>
        /// <param name="backendName"></param>
        /// <returns></returns>
        public static string GetNoteFieldValue(string notesXML, string backendName)
        {
            string result = string.Empty;

            XmlDocument xmlDoc = new XmlDocument();
            try
            {
                xmlDoc.LoadXml(notesXML);
                // The path is absolute, so the root element must be named notes; backendName is
                // spliced straight into the XPath, and a name that is not a valid step throws and
                // yields empty.
                XmlNode xn = xmlDoc.DocumentElement.SelectSingleNode("/notes/" + backendName);
                if (xn != null)
                {
                    // When the field's first child has children of its own, only that child's
                    // first child's text is used: for
                    // <notes><n><a><b>x</b><c>y</c></a></n></notes> and "n" the result is "x";
                    // otherwise the field's whole InnerText is returned.
                    if (xn.FirstChild != null && xn.FirstChild.HasChildNodes)
                    {
                        result = xn.FirstChild.FirstChild.InnerText ?? string.Empty;
                    }
                    else
                    {
                        result = xn.InnerText ?? string.Empty;
                    }
                }
            }
            catch //just return string.empty
            {
            }

            return result;
        }

        /// <summary>
        /// Loads the quote header XML and returns the value of the requested field.
        /// </summary>
        /// <param name="quoteHeaderXML"></param>
        /// <param name="BackendName"></param>
        /// <returns></returns>
        public static string GetQuoteHeaderFieldValue(string quoteHeaderXML, string BackendName)
        {
            string result = string.Empty;

            XmlDocument xmlDoc = new XmlDocument();
            try
            {
                // Parses on every call; any exception from parsing or lookup, such as a null or
                // malformed string, is swallowed and gives empty.
                xmlDoc.LoadXml(quoteHeaderXML);
                return GetQuoteHeaderFieldValue(xmlDoc, BackendName);
            }
            catch //just return string.empty
            {
                return result;
            }
        }

        /// <summary>
        /// Returns the value of the requested field, reusing a cached XmlDocument for the quote.
        /// </summary>
        /// <param name="quoteID"></param>
        /// <param name="quoteHeaderXML"></param>
        /// <param name="BackendName"></param>
        /// <returns></returns>
        public static string GetQuoteHeaderFieldValue(Guid? quoteID, string quoteHeaderXML, string BackendName)
        {
            if(quoteID == null) { return GetQuoteHeaderFieldValue(quoteHeaderXML, BackendName); }
            string result = string.Empty;

            try
            {
                // The cache key is the ID alone: within the sliding 5-minute window a later call
                // with the same ID gets the document parsed from the first XML seen, even if
                // quoteHeaderXML has changed.
                var doc = MakeXmlDocument(quoteID.Value, quoteHeaderXML);
                return GetQuoteHeaderFieldValue(doc, BackendName);
            }
            catch //just return string.empty
            {
            }

            return result;
        }

        /// <summary>
        /// Returns the value of the requested field, reusing a cached XmlDocument for the quote.
        /// </summary>
        /// <param name="quoteID"></param>
        /// <param name="quoteHeaderXML"></param>
        /// <param name="BackendName"></param>
        /// <returns></returns>
        public static string GetQuoteHeaderFieldValue(string quoteID, string quoteHeaderXML, string BackendName)
        {
            // Shares cache entries with the Guid overload whenever quoteID equals the Guid's
            // default ToString() text, since that overload builds its key from that text.
            if (string.IsNullOrEmpty(quoteID)) { return GetQuoteHeaderFieldValue(quoteHeaderXML, BackendName); }
            string result = string.Empty;

            try
            {
                var doc = MakeXmlDocument(quoteID, quoteHeaderXML);
                return GetQuoteHeaderFieldValue(doc, BackendName);
            }
            catch //just return string.empty
            {
            }

            return result;
        }

        /// <summary>
        /// Stops at the first non-empty value from, in order: an embedded CDATA document, a direct
        /// XPath under the root, the QuoteHeaderData/QuoteHeader layout, its customcontrol section,
        /// the shipping address, the ship date control, and the first attribute of the direct node.
        /// Exceptions here, such as a null BackendName or an invalid XPath, are not caught; only
        /// the string and ID overloads turn them into empty.
        /// </summary>
        public static string GetQuoteHeaderFieldValue(XmlDocument quoteHeaderXML, string BackendName)
        {
            string result = string.Empty;

            //See if there is a specific XML node with the value that is available (this will be pre-computed by triggers and is considered to be the fastest
            XmlNode node = null;
            // A name like "Data/CDATA/root/price" addresses XML stored as text inside the Data
            // node: newName drops "CDATA" and the character before it, giving "Data".
            if (BackendName.Contains("CDATA"))
            {
                int loc = BackendName.IndexOf("CDATA");
                string newName = BackendName.Substring(0, loc - 1);
                if (!string.IsNullOrEmpty(newName))
                {
                    string nodeInnerText = quoteHeaderXML.DocumentElement.SelectSingleNode(newName)?.InnerText;
                    if (nodeInnerText != null)
                    {
                        //Need to handle children here
                        if (BackendName.Substring(loc).Contains("/"))
                        {
                            // childPart keeps its leading '/', so it is an absolute path in the
                            // embedded document: "Data/CDATA/root/price" gives "/root/price",
                            // which matches only when the embedded root element is root.
                            string childPart = BackendName.Substring(BackendName.IndexOf('/', loc));
                            if (string.IsNullOrEmpty(childPart))
                            {
                                return nodeInnerText;
                            }
                            else
                            {
                                try
                                {
                                    var dataDoc = new XmlDocument();
                                    // Text that is not well-formed XML makes the method return
                                    // empty at once, skipping every later lookup; a parsed
                                    // document that merely lacks the child falls through to them.
                                    dataDoc.LoadXml(nodeInnerText);

                                    var childNode = dataDoc.DocumentElement.SelectSingleNode(childPart);

                                    if (childNode != null)
                                    {
                                        return childNode.InnerText;
                                    }
                                }
                                catch
                                {
                                    return string.Empty;
                                }
                            }
                        }
                        else
                        {
                            return nodeInnerText;
                        }
                    }
                }
            }

            node = quoteHeaderXML.DocumentElement.SelectSingleNode(BackendName);
            if (node != null)
            {
                result = node.InnerText;
            }


            // Everything below runs only when the direct XPath found nothing or empty text, and
            // each stage checks that result is still empty, so the first non-empty value wins.
            if (string.IsNullOrEmpty(result))
            {
                //we couldn't find it so dive into the structure (this is the oldest way of doing things.)
                //Before triggers migrated by QuoteCompute there was no Cacheing of the data, and all of this parsing and pulling of individual XML pieces had to be done again
                //on every XML reference. Now, most of the time, we're doing simple XPath evaluations to get to the data fast.
                XmlNode QRNode = quoteHeaderXML.DocumentElement;
                node = QRNode.SelectSingleNode("QuoteHeaderData");
                if (node != null)
                {
                    XmlNode node1 = node.SelectSingleNode("QuoteHeader");
                    if (node1 != null)
                    {
                        // The lowercased name is tried first; only if that misses is the
                        // exact-case name tried, its first attribute taken, and node2 cleared so
                        // the switch below is skipped.
                        XmlNode node2 = node1.SelectSingleNode(BackendName.ToLower());
                        if (node2 == null)
                        {
                            node2 = node1.SelectSingleNode(BackendName);

                            if (node2 != null)
                            {
                                result = GetAttrValue(node2, 0);
                                DateTime dtRes;
                                // A value containing ':' that parses as a date-time in the current
                                // culture is cut to midnight of that day and re-formatted with the
                                // current culture's default format, so its time part reads as
                                // zero.
                                if(result.Contains(":") && DateTime.TryParse(result, out dtRes))
                                {
                                    result = dtRes.Date.ToString();
                                }
                                node2 = null;
                            }
                        }
                        if (node2 != null)
                        {
                            // The match is case-sensitive, so only the exact name "shippingmethod"
                            // reads the second attribute; a differently cased name found by the
                            // lowercase lookup falls to the default.
                            switch (BackendName)
                            {
                                case "shippingmethod":
                                    result = GetAttrValue(node2, 1);
                                    break;
                                default:
                                    result = GetAttrValue(node2, 0);
                                    break;
                            }
                        }
                    }
                }

                // Custom header fields under QuoteHeader/customcontrol/CustomQuoteHeader are
                // matched by lowercased name and read from element text, not attributes.
                if (node != null && result.Length == 0)
                {
                    XmlNode custCtlNode = node.SelectSingleNode("QuoteHeader");

                    if (custCtlNode != null)
                    {
                        XmlNode customControl = custCtlNode.SelectSingleNode("customcontrol");
                        if (customControl != null)
                        {
                            XmlNode customControl1 = customControl.SelectSingleNode("CustomQuoteHeader");
                            if (customControl1 != null)
                            {
                                XmlNode quoteField = customControl1.SelectSingleNode(BackendName.ToLower());

                                if (quoteField != null)
                                {
                                    result = quoteField.InnerText;
                                }
                            }
                        }
                    }
                }

                // The shipping stage runs even when QuoteHeaderData was absent; node no longer
                // refers to QuoteHeaderData after this.
                node = QRNode.SelectSingleNode("Shipping");

                if (node != null && result.Length == 0)
                {
                    XmlNode shipNode = node.SelectSingleNode("ShippingAddress");

                    if (shipNode != null)
                    {
                        // Switched on the lowercased name: address fields read the first attribute
                        // of the lowercased element, while customfield1 to customfield3 look up
                        // the name in its original case and read the second attribute.
                        switch (BackendName.ToLower())
                        {
                            case "name":
                            case "address1":
                            case "address2":
                            case "address3":
                            case "city":
                            case "state":
                            case "zip":
                            case "phone":
                            case "fax":
                            case "shipcomment":
                                {

                                    node = shipNode.SelectSingleNode(BackendName.ToLower());

                                    if (node != null)
                                        result = GetAttrValue(node, 0);
                                    break;
                                }
                            case "customfield1":
                            case "customfield2":
                            case "customfield3":
                                {
                                    node = shipNode.SelectSingleNode(BackendName);

                                    if (node != null)
                                        result = GetAttrValue(node, 1);
                                    break;
                                }
                            default:
                                node = shipNode.SelectSingleNode(BackendName.ToLower());

                                if (node != null)
                                    result = GetAttrValue(node, 0);

                                break;
                        }
                    }
                }

                // The '//' lets ShipDateControl sit at any depth under ShipDates; planshipdate and
                // defaultshipdate both return its DefaultShipDate attribute.
                node = QRNode.SelectSingleNode("ShipDates//ShipDateControl");
                if (node != null && result == string.Empty)
                {
                    switch (BackendName.ToLower())
                    {
                        case "planshipdate":
                        case "defaultshipdate":
                            {
                                XmlAttribute attr = node.Attributes["DefaultShipDate"];

                                if (attr != null)
                                    result = attr.Value;

                                break;
                            }
                    }
                }

                // Same node as the direct XPath at the start, but now read from its first
                // attribute, which covers values held in an attribute rather than text.
                node = QRNode.SelectSingleNode(BackendName);
                if (node != null && result.Length == 0)
                    result = GetAttrValue(node, 0);
            }

            return result;
        }

        public static string GetQuoteHeaderFieldValueByXML(string sXML, string BackendName)
        {
            string result = string.Empty;

            // Only the exact empty string maps to "None"; a null sXML is passed on, fails to parse
            // and comes back as an empty string.
            if (sXML != string.Empty)
            {
                result = GetQuoteHeaderFieldValue(sXML, BackendName);
            }
            else
            {
                result = "None";
            }

            return result;
        }

        public static string GetQuoteHeaderFieldValueByXML(Guid? quoteID, string sXML, string BackendName)
        {
            string result = string.Empty;

            // A null or bad sXML for a quote ID already cached is still answered from the cached
            // document.
            if (sXML != string.Empty)
            {
                result = GetQuoteHeaderFieldValue(quoteID, sXML, BackendName);
            }
            else
            {
                result = "None";
            }

            return result;
        }

        public static string GetQuoteHeaderFieldValueByXML(string quoteID, string sXML, string BackendName)
        {
            string result = string.Empty;

            if (sXML != string.Empty)
            {
                result = GetQuoteHeaderFieldValue(quoteID, sXML, BackendName);
            }
            else
            {
                result = "None";
            }

            return result;
        }

        public static string GetQuoteHeaderFieldValueByXML(XmlDocument quoteHeaderXml, string BackendName)
        {
            string result = string.Empty;

            if (quoteHeaderXml != null)
            {
                result = GetQuoteHeaderFieldValue(quoteHeaderXml, BackendName);
            }
            else
            {
                result = "None";
            }

            return result;
        }

        /// <summary>
        /// Picks an attribute by position in document order, not by name: for &lt;x code="A"
        /// name="Ground"/&gt; and Count 1 the result is "Ground"; a missing index or a node without
        /// attributes, such as a text node, gives empty.
        /// </summary>
        private static string GetAttrValue(System.Xml.XmlNode node, int Count)
        {
            XmlNamedNodeMap attrs = node.Attributes;

            if (attrs != null)
            {
                if (attrs.Count > Count)
                    return attrs.Item(Count).Value;
            }

            return string.Empty;
        }

        private static XmlDocument MakeXmlDocument(Guid quoteID, string xml) => MakeXmlDocument(quoteID.ToString(), xml);
        private static XmlDocument MakeXmlDocument(string quoteID, string xml)
        {
            // Lazy defers parsing so that it runs at most once per cache entry even when threads
            // race on one key; its default thread-safe mode also keeps a thrown parse exception,
            // so a bad document for an ID keeps failing until the entry expires.
            var theValue = new Lazy<XmlDocument>(() => MakeXmlDocument(xml));

            var key = "QH_XMLREADER::" + quoteID;
            // AddOrGetExisting returns null when this call stored the entry, so ?? falls back to
            // the Lazy just built; otherwise the stored Lazy is reused and the policy passed here
            // is ignored.
            var lazy = MemoryCache.Default.AddOrGetExisting(key, theValue, new CacheItemPolicy { SlidingExpiration = TimeSpan.FromMinutes(5) }) as Lazy<XmlDocument> ?? theValue;

            return lazy.Value;
        }

        private static XmlDocument MakeXmlDocument(string xml)
        {
            var dataDoc = new XmlDocument();
            dataDoc.LoadXml(xml);

            return dataDoc;
        }
    }
}
