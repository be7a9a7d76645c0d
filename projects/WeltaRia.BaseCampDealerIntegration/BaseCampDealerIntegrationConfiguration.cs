/*
 * Turns an XML configuration string into three results: custom field descriptors split into
 * quote-level and line-item lists, an optional line item options configuration, and a list of
 * extra data field names. The constructor walks the root element's direct element children and
 * sends each known section to its handler by exact, case-sensitive name, ignoring any other names.
 * Custom field element names carry both a type name and an index, such as "LineItemNotes12", and
 * are split apart before being sorted into a list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace WeltaRia.BaseCampDealerIntegration
{
    /// <summary>
    /// Provides configuration options requested inside the BOX's configuration section.
    /// </summary>
    internal class BaseCampDealerIntegrationConfiguration
    {
        #region --Member Variables--
        /// <summary>
        /// Fully loaded Line Item Options Config provided by the client, which is needed for adding the option information.
        /// </summary>
        public WeltaRia.LineItemOptions.LineItemOptionsConfig LineItemOptionsConfiguration;
        /// <summary>
        /// Extra data fields to serialize for the line items.
        /// </summary>
        public List<string> LineItemExtraDataFields = new List<string>();

        /// <summary>
        /// Holds every parsed custom field whose type is neither LineItemField nor LineItemNotes,
        /// in document order.
        /// </summary>
        public List<BaseCampDealerIntegrationCustomField> QuoteCustomFields = new List<BaseCampDealerIntegrationCustomField>();
        public List<BaseCampDealerIntegrationCustomField> LineItemCustomFields = new List<BaseCampDealerIntegrationCustomField>();
        #endregion

        #region --Constructors--
        public BaseCampDealerIntegrationConfiguration(string ConfigurationXML, bool IncludeLineItemOptions, bool IncludeLineItemExtraDataFields)
        {
            // A null or empty string leaves the lists empty and LineItemOptionsConfiguration null;
            // malformed XML makes LoadXml throw, and that exception reaches the caller.
            if (!string.IsNullOrEmpty(ConfigurationXML))
            {
                XmlDocument ConfigurationDoc = new XmlDocument();
                ConfigurationDoc.LoadXml(ConfigurationXML);

                // A repeated CustomFields or LineItemExtraDataFields section appends to the same
                // lists, while a repeated LineItemOptionsConfiguration section replaces the
                // earlier object.
                foreach (XmlNode CurrentChildNode in ConfigurationDoc.DocumentElement.ChildNodes)
                {
                    if (CurrentChildNode.NodeType == XmlNodeType.Element)
                    {
                        switch (CurrentChildNode.Name)
                        {
                            case "CustomFields":
                                ProcessCustomFields(CurrentChildNode);
                                break;
                            case "LineItemOptionsConfiguration":
                                if (IncludeLineItemOptions)
                                {
                                    // This object is only created when the flag is set and the
                                    // section exists, so callers must allow for null.
                                    LineItemOptionsConfiguration = new LineItemOptions.LineItemOptionsConfig(null, true, true);
                                    LineItemOptionsConfiguration.ProcessConfigXML(CurrentChildNode);
                                }
                                break;
                            case "LineItemExtraDataFields":
                                if (!IncludeLineItemExtraDataFields)
                                {
                                    // This break leaves the switch, so the section is skipped
                                    // entirely when extra data fields are not requested.
                                    break;
                                }
                                ProcessLineItemExtraDataFields(CurrentChildNode);
                                break;
                        }
                    }
                }

            }

        }
        /// <summary>
        /// Processes line item extra data fields from the XML
        /// </summary>
        /// <param name="TopLevelNode">Top level node, which is the LineItemExtraDataFields node.</param>
        private void ProcessLineItemExtraDataFields(XmlNode TopLevelNode)
        {
            foreach (XmlNode CurrentChild in TopLevelNode.ChildNodes)
            {
                if (CurrentChild.NodeType == XmlNodeType.Element)
                {
                    // Only the element's text is kept, not its name; duplicates and empty strings
                    // are added as they are.
                    this.LineItemExtraDataFields.Add(CurrentChild.InnerText);
                }
            }
        }
        /// <summary>
        /// Parses the custom fields from the Business Rules
        /// </summary>
        /// <param name="TopLevelNode">Top level node, which is the CustomFields node.</param>
        private void ProcessCustomFields(XmlNode TopLevelNode)
        {
            foreach (XmlNode CurrentChild in TopLevelNode.ChildNodes)
            {
                if (CurrentChild.NodeType == XmlNodeType.Element)
                {
                    string FieldName = CurrentChild.Name;
                    var FieldTypeName = BaseCampDealerIntegrationCustomFieldTypes.None;
                    var FieldIndex = -1;

                    // Finds the first digit; the text before it must be an enum name and the text
                    // from it onward the index, so "LineItemNotes12" gives prefix "LineItemNotes"
                    // and index 12. A name without digits never enters the loop body and stays
                    // None.
                    for (int i = 0; i < FieldName.Length; i++)
                    {
                        if (char.IsDigit(FieldName[i]))
                        {
                            // The whole tail must parse as an integer, so "LineItemNotes1x" is
                            // rejected and the element is dropped.
                            if (!Int32.TryParse(FieldName.Substring(i), out FieldIndex))
                            {
                                FieldTypeName = BaseCampDealerIntegrationCustomFieldTypes.None;
                                break;
                            }

                            try
                            {
                                // Parsing is case-sensitive; an empty prefix, as in "12", or an
                                // unknown name throws and is caught below, and a prefix of "None"
                                // parses but is then filtered out.
                                FieldTypeName = (BaseCampDealerIntegrationCustomFieldTypes)Enum.Parse(typeof(BaseCampDealerIntegrationCustomFieldTypes), FieldName.Substring(0, i));
                                break;
                            }
                            catch
                            {
                                FieldTypeName = BaseCampDealerIntegrationCustomFieldTypes.None;
                                break;
                            }
                        }
                    }

                    // None here means the name lacked a digit, had a bad index or had an unknown
                    // type, and such elements are silently skipped.
                    if (FieldTypeName != BaseCampDealerIntegrationCustomFieldTypes.None)
                    {
                        BaseCampDealerIntegrationCustomField NewCustomField = new BaseCampDealerIntegrationCustomField();
                        NewCustomField.FieldType = FieldTypeName;
                        NewCustomField.Index = FieldIndex;

                        List<BaseCampDealerIntegrationCustomField> ParentList;

                        // Only these two types are routed to the line item list; every other
                        // recognised type goes to the quote list.
                        if (FieldTypeName == BaseCampDealerIntegrationCustomFieldTypes.LineItemField ||
                            FieldTypeName == BaseCampDealerIntegrationCustomFieldTypes.LineItemNotes)
                        {
                            ParentList = this.LineItemCustomFields;
                        }
                        else
                        {
                            ParentList = this.QuoteCustomFields;
                        }

                        // Entries are not deduplicated, so the same element name listed twice
                        // produces two fields with equal type and index.
                        ParentList.Add(NewCustomField);
                    }

                }
            }
        }
        #endregion
    }
}
