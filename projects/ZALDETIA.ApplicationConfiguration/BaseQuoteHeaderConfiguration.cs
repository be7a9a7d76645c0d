/*
 * Builds a quote header configuration from the element children of one XML node, turning each into
 * a header field, a visibility flag or a lookup table. Element names containing "Configurable" go
 * through LoadConfigurableField and every other unrecognised name through LoadStandardField; each
 * field gets an order number in document order. Both constructors call Init before LoadXml, so the
 * dictionaries exist before anything is added. CloneFields hands out writeable copies of the
 * fields. The ref overload also passes back the names of the BusinessSegment and OrderType fields.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace ZALDETIA.ApplicationConfiguration
{
    public class BaseQuoteHeaderConfiguration
    {
        public enum BaseQuoteHeaderFieldControlTypes
        {
            Text,
            ComboBox,
            DatePicker,
            Currency,
            Checkbox,
            Button
        }

        /// <summary>
        /// Header fields keyed by XML element name; because LoadXml uses Add, a repeated element
        /// name throws ArgumentException during loading.
        /// </summary>
        private Dictionary<string, BaseQuoteHeaderField> m_oFields;

        /// <summary>
        /// Filled only from CustomHeaderStringIntPairs, and each such element clears it first, so
        /// when the element appears twice only the last one's pairs remain.
        /// </summary>
        private Dictionary<string, int> m_oStringIntPairs;

        /// <summary>
        /// Maximum lengths keyed by the trimmed Field text from ShippingTabConfiguration; only
        /// positive lengths are stored.
        /// </summary>
        private Dictionary<string, int> m_oShippingFieldLength;

        /// <summary>
        /// Parses the whole string; the BusinessSegment and OrderType names found while loading go
        /// into locals and are discarded.
        /// </summary>
        public BaseQuoteHeaderConfiguration(string sXML)
        {
            // Must run before LoadXml, which adds into the three dictionaries.
            Init();

            string sBusinessSegmentText = null;
            string sOrderTypeText = null;
            XmlDocument XmlDoc = new XmlDocument();
            XmlDoc.LoadXml(sXML);
            LoadXml(XmlDoc.DocumentElement, ref sBusinessSegmentText, ref sOrderTypeText);
        }

        /// <summary>
        /// Reads the children of an already parsed node; BusinessSegmentText and OrderTypeText keep
        /// the caller's values unless those elements are present.
        /// </summary>
        public BaseQuoteHeaderConfiguration(XmlNode XML, ref string BusinessSegmentText, ref string OrderTypeText)
        {
            Init();
            LoadXml(XML, ref BusinessSegmentText, ref OrderTypeText);  //Defines methods to process individual configuration options from the headerNode of the estimator configuration
        }

        /// <summary>
        /// Creates the empty collections.
        /// </summary>
        private void Init()
        {
            m_oFields = new Dictionary<string, BaseQuoteHeaderField>();
            m_oStringIntPairs = new Dictionary<string, int>();
            m_oShippingFieldLength = new Dictionary<string, int>();
        }

        /// <summary>
        /// Builds a new dictionary, presized to the field count, with one
        /// BaseQuoteHeaderFieldWriteable per field, so adding or removing entries in the result
        /// leaves m_oFields unchanged.
        /// </summary>
        public Dictionary<string, BaseQuoteHeaderFieldWriteable> CloneFields()
        {
            Dictionary<string, BaseQuoteHeaderFieldWriteable> oFields = new Dictionary<string, BaseQuoteHeaderFieldWriteable>(m_oFields.Count);
            foreach (KeyValuePair<string, BaseQuoteHeaderField> kvp in m_oFields)
                oFields.Add(kvp.Key, new BaseQuoteHeaderFieldWriteable(kvp.Value));

            return oFields;
        }

        /// <summary>
        /// Gets a collection of individual header fields from the client configuration.
        /// </summary>
        public IReadOnlyDictionary<String, BaseQuoteHeaderField> ConfigValues
        {
            get
            {
                return m_oFields;
            }
        }

        /// <summary>
        /// True if the shipping tab should be hidden.
        /// </summary>
        public Boolean HideShipping 
        {
            get;
            private set;  //Defined from the client configuration
        }

        /// <summary>
        /// True if the billing tab should be hidden.
        /// </summary>
        public Boolean HideBilling
        {
            get;
            private set;  //Defined from the client configuration
        }

        /// <summary>
        /// True if the individual ship date column should be hidden
        /// </summary>
        public Boolean HideLineItemShipDates
        {
            get;
            private set;  //Defined from the client configuration
        }

        /// <summary>
        /// Gets the string int pairs for the given configuration
        /// </summary>
        public IReadOnlyDictionary<String, int> StringIntPairs
        {
            get
            {
                return m_oStringIntPairs;
            }
        }

        public IReadOnlyDictionary<String, int> ShippingFieldLength
        {
            get
            {
                return m_oShippingFieldLength;
            }
        }

        private void LoadXml(XmlNode XML, ref string BusinessSegmentText, ref string OrderTypeText)
        {
            // The order rises only when a field is added, so flags and tables take no number; for
            // children HideShipping, ConfigurableA, BusinessSegment the fields get 1 and 2.
            int iFieldOrder = 1;
            foreach (System.Xml.XmlNode node in XML.ChildNodes)
            {
                // Skips comments, whitespace and text nodes so they never become fields.
                if (node.NodeType != XmlNodeType.Element)
                    continue;
                string sNodeName = node.Name;
                // Contains is case-sensitive and matches anywhere in the name, so
                // "MyConfigurableX" is also a configurable field.
                if (sNodeName.Contains("Configurable"))
                {
                    BaseQuoteHeaderField oField = new BaseQuoteHeaderField(sNodeName, iFieldOrder);
                    oField.LoadConfigurableField(node);
                    m_oFields.Add(sNodeName, oField);
                    iFieldOrder++;
                }
                else
                {
                    switch (sNodeName)
                    {
                        case "HideShipping":
                            // bool.Parse accepts only "true" or "false" (any case, surrounding
                            // whitespace allowed); text such as "1" throws FormatException out of
                            // the constructor.
                            HideShipping = bool.Parse(node.InnerText);
                            break;

                        case "HideBilling":
                            HideBilling = bool.Parse(node.InnerText);
                            break;

                        case "HideLineItemShipDates":
                            HideLineItemShipDates = bool.Parse(node.InnerText);
                            break;

                        case "CustomHeaderStringIntPairs":
                            GetCustomHeaderStringIntPairs(node);
                            break;

                        case "ShippingTabConfiguration":
                            GetShippingTabConfiguration(node);
                            break;

                        // Any element name not matched above becomes a standard field.
                        default:
                            BaseQuoteHeaderField oField = new BaseQuoteHeaderField(sNodeName, iFieldOrder);
                            oField.LoadStandardField(node);
                            m_oFields.Add(sNodeName, oField);
                            iFieldOrder++;
                            // The caller receives the field's Name as loaded, not the element's
                            // inner text.
                            if (sNodeName == "BusinessSegment")
                                BusinessSegmentText = oField.Name;
                            if (sNodeName == "OrderType")
                                OrderTypeText = oField.Name;
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Retreive the string values that the client has specified in the client configuration file.
        /// </summary>
        /// <param name="node">XmlNode containing the configuration values.</param>
        private void GetCustomHeaderStringIntPairs(XmlNode node)
        {
            m_oStringIntPairs.Clear();

            foreach (XmlNode child in node.ChildNodes)
            {
                if (child.Name == "pair")
                {
                    // A non-integer int value or a duplicate string name throws inside this try
                    // and is caught, so only that pair is skipped and later pairs still load.
                    try
                    {
                        // SelectSingleNode takes the first child of each name; further string or
                        // int children are ignored.
                        XmlNode StringNode = child.SelectSingleNode("string");
                        XmlNode IntNode = child.SelectSingleNode("int");
                        if (StringNode != null && IntNode != null)
                        {
                            string sName = StringNode.InnerText;
                            int iValue = Int32.Parse(IntNode.InnerText);
                            // Blank names are skipped, but a non-blank name is stored untrimmed,
                            // so " Size" and "Size" are different keys.
                            if (sName.Trim() != "")
                                m_oStringIntPairs.Add(sName, iValue);
                        }
                    }
                    catch
                    {
                    }
                }
            }
        }

        private void GetShippingTabConfiguration(XmlNode node)
        {
            m_oShippingFieldLength.Clear();
            
            XmlNode StringNode = null;
            string sName = "";
            int iValue = 0;

            foreach (XmlNode child in node.ChildNodes)
            {
                // sName and iValue are reset for each child, so a child that is missing Field or
                // MaxLength is not recorded. A repeated Field name still makes Add throw.
                sName = "";
                iValue = 0;
                StringNode = child.SelectSingleNode("Field");
                if (StringNode != null)
                {
                    sName = StringNode.InnerText.Trim();
                }

                StringNode = child.SelectSingleNode("MaxLength");
                if (StringNode != null)
                {
                    // There is no try here, so a MaxLength that is not an integer throws
                    // FormatException out of the constructor.
                    iValue = Int32.Parse(StringNode.InnerText);
                }

                // A missing or blank Field, or a MaxLength of zero, negative or absent, leaves the
                // child unrecorded.
                if (!String.IsNullOrEmpty(sName) && iValue > 0)
                {
                    m_oShippingFieldLength.Add(sName, iValue);
                }
            }//for loop

        }
    }
}
