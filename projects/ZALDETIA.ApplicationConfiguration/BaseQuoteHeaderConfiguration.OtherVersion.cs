/*
 * Parses a quote header definition into field settings, three flags and two integer lookup tables.
 * LoadXml walks the direct children once. Names containing Configurable, and every name not listed
 * in the switch, become BaseQuoteHeaderField entries keyed by element name with a running
 * position. The flag and table elements fill the properties and the two dictionaries. Init must
 * run first, because every branch writes into the dictionaries it creates.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace ZALDETIA.ApplicationConfiguration
{
    public class BaseQuoteHeaderConfiguration
    {
        private Dictionary<string, BaseQuoteHeaderField> m_oFields;
        private Dictionary<string, int> m_oStringIntPairs;
        private Dictionary<string, int> m_oShippingFieldLength;

        /// <summary>
        /// The segment and order type texts found during loading are discarded here; the node
        /// constructor hands them back.
        /// </summary>
        public BaseQuoteHeaderConfiguration(string sXML)
        {
            Init();
            string BusinessSegmentText = null;
            string OrderTypeText = null;

            System.Xml.XmlDocument oDocument = new System.Xml.XmlDocument();
            oDocument.LoadXml(sXML);

            LoadXml(oDocument.DocumentElement, ref BusinessSegmentText, ref OrderTypeText);
        }

        /// <summary>
        /// The ref arguments are assigned only when a BusinessSegment or OrderType element exists;
        /// otherwise they keep the caller's values.
        /// </summary>
        public BaseQuoteHeaderConfiguration(XmlNode XML, ref string BusinessSegmentText, ref string OrderTypeText)
        {
            Init();
            LoadXml(XML, ref BusinessSegmentText, ref OrderTypeText);
        }

        private void Init()
        {
            m_oFields = new Dictionary<string, BaseQuoteHeaderField>();
            m_oStringIntPairs = new Dictionary<string, int>();
            m_oShippingFieldLength = new Dictionary<string, int>();
        }

        /// <summary>
        /// Create a clone of the fields for viewmodel consumption.
        /// </summary>
        public Dictionary<string, BaseQuoteHeaderFieldWriteable> CloneFields()
        {
            // Keys are reused as they are, and each value is wrapped in a new
            // BaseQuoteHeaderFieldWriteable built from the stored field. The capacity is preset to
            // the source count.
            Dictionary<string, BaseQuoteHeaderFieldWriteable> headerFields = new Dictionary<string, BaseQuoteHeaderFieldWriteable>(m_oFields.Count);

            foreach (var kvp in m_oFields)
            {
                headerFields.Add(kvp.Key, new BaseQuoteHeaderFieldWriteable(kvp.Value));
            }
            return headerFields;
        }

        /// <summary>
        /// Return configuration values for this class.
        /// </summary>
        public IReadOnlyDictionary<string, BaseQuoteHeaderField> ConfigValues
        {
            // Returns the same dictionary the loader fills, typed as read-only.
            get { return m_oFields; }
        }

        public bool HideShipping { get; private set; }
        public bool HideBilling { get; private set; }
        public bool HideLineItemShipDates { get; private set; }
        public IReadOnlyDictionary<string, int> StringIntPairs { get { return m_oStringIntPairs; } }
        public IReadOnlyDictionary<string, int> ShippingFieldLength { get { return m_oShippingFieldLength; } }

        private void LoadXml(XmlNode XML, ref string BusinessSegmentText, ref string OrderTypeText)
        {
            // The position starts at 1 and advances only when a field is added, so flag and table
            // elements take none. Example: HideShipping, Customer, ConfigurableA gives Customer
            // position 1 and ConfigurableA position 2.
            int index = 1;

            foreach (XmlNode Node in XML.ChildNodes)
            {

                string innerText = Node.Name;
                // The substring test is case-sensitive and matches anywhere in the name. A
                // repeated element name throws ArgumentException on Add and aborts the load.
                if (innerText.Contains("Configurable"))
                {
                    BaseQuoteHeaderField field = new BaseQuoteHeaderField(innerText, index);
                    field.LoadConfigurableField(Node);
                    m_oFields.Add(innerText, field);
                    index++;
                }
                else
                {
                    switch (innerText)
                    {
                        case "HideShipping":
                            // Boolean.Parse accepts True or False in any case, with surrounding
                            // whitespace. Any other text, such as 1, throws FormatException out of
                            // the constructor.
                            HideShipping = Boolean.Parse(Node.InnerText);
                            break;

                        case "HideBilling":
                            HideBilling = Boolean.Parse(Node.InnerText);
                            break;


                        case "HideLineItemShipDates":
                            HideLineItemShipDates = Boolean.Parse(Node.InnerText);
                            break;

                        case "CustomHeaderStringIntPairs":
                            GetCustomHeaderStringIntPairs(Node);
                            break;

                        case "ShippingTabConfiguration":
                            GetShippingTabConfiguration(Node);
                            break;

                        default: //If not any of the above, then is a standard text field
                            BaseQuoteHeaderField field = new BaseQuoteHeaderField(innerText, index);
                            field.LoadStandardField(Node);
                            m_oFields.Add(innerText, field);
                            index++;

                            // The ref outputs receive the created field's Name property, not the
                            // element name.
                            if (innerText == "BusinessSegment")
                            {
                                BusinessSegmentText = field.Name;
                            }
                            else if (innerText == "OrderType")
                            {
                                OrderTypeText = field.Name;
                            }

                            break;
                    }
                }

            }
        }

        private void GetCustomHeaderStringIntPairs(XmlNode node)
        {
            // Clearing first means a later CustomHeaderStringIntPairs element replaces the earlier
            // pairs instead of adding to them.
            m_oStringIntPairs.Clear();
            foreach (XmlNode curNode in node.ChildNodes)
            {
                if (curNode.Name == "pair")
                {
                    try
                    {
                        // Only the first string and int children of a pair are used. A pair whose
                        // int fails to parse, or whose string repeats an existing key, throws
                        // inside the try and is skipped silently. Keys are stored untrimmed; for
                        // example, string Rush with int 3 adds Rush mapped to 3.
                        XmlNode valNode = curNode.SelectSingleNode("string");
                        XmlNode idNode = curNode.SelectSingleNode("int");
                        if (valNode != null && idNode != null)
                        {
                            string value = valNode.InnerText;
                            int id = Int32.Parse(idNode.InnerText);
                            if (value.Trim() != "")
                            {
                                m_oStringIntPairs.Add(value, id);
                            }
                        }
                    }//try
                    catch
                    { }//catch
                }//if
            }//foreach
        }

        /// <summary>
        /// maxlength carries over from one child to the next. A child missing MaxLength reuses the
        /// previous value, a child missing Field is skipped, and a repeated field id throws on Add. A
        /// non-numeric MaxLength throws, because nothing catches it here.
        /// </summary>
        private void GetShippingTabConfiguration(XmlNode node)
        {
            // A later ShippingTabConfiguration element likewise replaces the previous table.
            m_oShippingFieldLength.Clear();
            XmlNode curNode = null;
            string fieldId = "";
            int maxlength = 0;
            foreach (XmlNode curChildNode in node.ChildNodes)
            {
                // fieldId is reset for every child, but maxlength is not. Example: Name with
                // MaxLength 40, then City with no MaxLength, gives Name 40 and City 40. Zero or a
                // negative value adds nothing.
                fieldId = "";
                curNode = curChildNode.SelectSingleNode("Field");
                if (curNode != null)
                {
                    fieldId = curNode.InnerText.Trim();
                }
                curNode = curChildNode.SelectSingleNode("MaxLength");
                if (curNode != null)
                {
                    maxlength = Int32.Parse(curNode.InnerText);
                }
                if (!string.IsNullOrEmpty(fieldId) && maxlength > 0)
                {
                    m_oShippingFieldLength.Add(fieldId, maxlength);
                }
            }
        }

        public enum BaseQuoteHeaderFieldControlTypes
        {
            Text = 0,
            ComboBox = 1,
            DatePicker = 2,
            Currency = 3,
            Checkbox = 4,
            /// <summary>
            /// Button has no explicit value, so it takes 5, one past Checkbox.
            /// </summary>
            Button
        }
    }
}
