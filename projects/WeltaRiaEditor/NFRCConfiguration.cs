/*
 * Parses and rebuilds the XML settings for an NFRC ratings import. The constructor reads column
 * name rules, manufacturer product code rules, extra code display names and three boolean flags
 * from the root element. XMLText writes them back into a new document in the same shape. Column
 * name rules fall back to the built-in defaults when absent and are left out again when unchanged,
 * so default rules never appear in the stored text. The two import behavior properties are fixed
 * values, not stored settings.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Linq;

using WeltaRia;
using WeltaRia.BusinessLogic;
using WeltaRia.BusinessLogic.Participants;

using EntityCollection = WeltaRia.BusinessLogic.Participants.EntityCollection;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Configuration for importing NFRC ratings, stored as XML
    /// </summary>
    public class NFRCConfiguration
    {
        public List<ColumnNameTransformation> ColumnNameTransformations;
        public List<ManufacturerProductCodeRule> ManufacturerProductCodeRules;
        /// <summary>
        /// Display names are indexed by the number in their attribute name. The constructor
        /// allocates slots 0 to 12, but XMLText only writes slots 1 to 12.
        /// </summary>
        public string[] ExtraCodeDisplayNames;
        public bool UseEmissivitySurface;
        public bool UseFrameEmissivity;
        public bool UseFrameAbsorptance;
        public bool ImportPreservesDeletedFlag { get { return false; } }
        public bool ImportReplacesEntireCPDProductLine { get { return true; } }


        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="XMLText"></param>
        public NFRCConfiguration(string XMLText)
        {
            ExtraCodeDisplayNames = new string[13];
            XmlDocument XMLDocument = new XmlDocument();
            // Null or empty text becomes an empty root element, which gives default column rules,
            // no product code rules, no display names and all flags false. Malformed text makes
            // LoadXml throw XmlException.
            XMLDocument.LoadXml(string.IsNullOrEmpty(XMLText) ? "<NFRCConfiguration/>" : XMLText);

            //ColumnNameTransformationsList
            this.ColumnNameTransformations = GetColumnNameTransformations(XMLDocument);
            // Never null: an absent node yields an empty list.
            this.ManufacturerProductCodeRules = GetManufacturerProductCodeRules(XMLDocument);
            foreach (XmlAttribute att in XMLDocument.DocumentElement.Attributes)
            {
                string value = att.Value;
                string attributeName = att.Name;
                if (attributeName.StartsWith("ExtraCode"))
                {
                    string numberPortion = attributeName.Substring("ExtraCode".Length);
                    // ExtraCode3 fills slot 3. A suffix that is not a number throws
                    // FormatException, and one above 12 or below 0 throws
                    // IndexOutOfRangeException.
                    ExtraCodeDisplayNames[int.Parse(numberPortion)] = value;
                }
                else
                {
                    switch (attributeName)
                    {
                        case "UseEmissivitySurface":
                            // bool.Parse accepts True or False in any letter case and throws on
                            // anything else. Attributes not named here, including the two written
                            // for the fixed import properties, are ignored on read.
                            UseEmissivitySurface = bool.Parse(value);
                            break;
                        case "UseFrameEmissivity":
                            UseFrameEmissivity = bool.Parse(value);
                            break;
                        case "UseFrameAbsorptance":
                            UseFrameAbsorptance = bool.Parse(value);
                            break;
                    }
                }
            }
        }

        public string XMLText
        {
            get
            {
                // A fresh document is built on every read, so the text reflects the current field
                // values.
                XmlDocument XMLDocument = new XmlDocument();
                XmlElement NFRCConfiguration = XMLDocument.CreateElement("NFRCConfiguration");
                XMLDocument.AppendChild(NFRCConfiguration);

                // The root is appended first because this call appends its element to
                // DocumentElement. It leaves the element out when the rules equal the defaults.
                ColumnNameTransformation.ConstructNFRCRatingsColumnNameTransformationsNode(this.ColumnNameTransformations,XMLDocument);
                ManufacturerProductCodeRule.ConstructManufacturerProductCodeRulesNode(ManufacturerProductCodeRules, XMLDocument);

                XmlAttribute att;
                // Flags are written only when true; the constructor leaves absent flags false, so
                // a false flag needs no attribute.
                if (UseEmissivitySurface)
                {
                    att = XMLDocument.CreateAttribute("UseEmissivitySurface");
                    att.Value = "True";
                    NFRCConfiguration.Attributes.Append(att);
                }
                if (UseFrameEmissivity)
                {
                    att = XMLDocument.CreateAttribute("UseFrameEmissivity");
                    att.Value = "True";
                    NFRCConfiguration.Attributes.Append(att);
                }
                if (UseFrameAbsorptance)
                {
                    att = XMLDocument.CreateAttribute("UseFrameAbsorptance");
                    att.Value = "True";
                    NFRCConfiguration.Attributes.Append(att);
                }
                if (ImportPreservesDeletedFlag)
                {
                    att = XMLDocument.CreateAttribute("ImportPreservesDeletedFlag");
                    att.Value = "True";
                    NFRCConfiguration.Attributes.Append(att);
                }
                if (ImportReplacesEntireCPDProductLine)
                {
                    att = XMLDocument.CreateAttribute("ImportReplacesEntireCPDProductLine");
                    att.Value = "True";
                    NFRCConfiguration.Attributes.Append(att);
                }

                // Starts at 1, so a name read from ExtraCode0 stays in memory but is dropped here.
                // Null or empty names are skipped and read back as null.
                for (int i = 1; i <= 12; i++)
                {
                    string displayName = ExtraCodeDisplayNames[i];
                    if (!string.IsNullOrEmpty(displayName))
                    {
                        att = XMLDocument.CreateAttribute("ExtraCode" + i.ToString());
                        att.Value = displayName;
                        NFRCConfiguration.Attributes.Append(att);
                    }
                }

                return XMLDocument.OuterXml;
            }
        }

        private List<ManufacturerProductCodeRule> GetManufacturerProductCodeRules(XmlDocument oXMLData)
        {
            List<ManufacturerProductCodeRule> Ret = new List<ManufacturerProductCodeRule>();
            // SelectSingleNode with a bare name searches only the direct children of the root.
            XmlNode ManufacturerProductCodeRulesNode = oXMLData.DocumentElement.SelectSingleNode("ManufacturerProductCodeRules");
            if (ManufacturerProductCodeRulesNode != null)
            {
                if (ManufacturerProductCodeRulesNode.NodeType == XmlNodeType.Element)
                {
                    ManufacturerProductCodeRule.LoadFromXMLNode(ManufacturerProductCodeRulesNode,Ret);
                }
            }
            return Ret;
        }

        /// <summary>
        /// Called from the constructor while the field is still null, so the XML is always checked.
        /// A missing element, or one with no children, leaves the field null, and the defaults are
        /// used instead. The method assigns the field itself and also returns it.
        /// </summary>
        private List<ColumnNameTransformation> GetColumnNameTransformations(XmlDocument oXMLData)
        {
            if (this.ColumnNameTransformations == null)
            {
                XmlNode SchemaTransformationsNode = oXMLData.DocumentElement.SelectSingleNode("ColumnNameTransformations");
                if (SchemaTransformationsNode != null)
                {
                    if (SchemaTransformationsNode.NodeType == XmlNodeType.Element)
                    {
                        this.ColumnNameTransformations = ColumnNameTransformation.LoadFromXMLNode(SchemaTransformationsNode);
                    }
                }
            }
            if (this.ColumnNameTransformations == null)
            {
                ColumnNameTransformations = ColumnNameTransformation.GetDefaultNFRCRatingsColumnNameTransformations();
            }
            return ColumnNameTransformations;
        }
    }
}
