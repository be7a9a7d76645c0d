/*
 * Bundles the inputs of a quote request: product category and type IDs, a list of take-off values
 * and two sets of attribute records. GetSerialization turns these into a hand-written XML string
 * and LoadSerialization reads it back. GetSerialization writes the two IDs first and then each
 * collection inside its own wrapper element, delegating each item to that item's GetSerialization.
 * A null collection is left out entirely rather than written empty. LoadSerialization reads the
 * root's element children by name, parses the IDs, and rebuilds each collection that appears,
 * replacing its previous contents; a collection absent from the XML keeps whatever it held before.
 */
using System.Collections.Generic;
using System.Text;
using System.Xml;

using TormeVex;

namespace WeltaRia
{
    public class TouchQuoteParameters
    {
        /// <summary>
        /// Null means the TakeOffData element is omitted from the XML; an empty list writes an
        /// empty wrapper element instead.
        /// </summary>
        public List<UnitTakeoffData> TakeOffData { get; set; }
        public int ZALRINEXProductCategoryID { get; set; }
        public int ZALRINEXProductTypeID { get; set; }
        /// <summary>
        /// The sets that LoadSerialization creates use default equality, and the record type does
        /// not override Equals, so two records with equal values both stay in the set. A set
        /// assigned from outside keeps its own comparer, because loading only calls Clear on it.
        /// </summary>
        public HashSet<ZALRINEXProductTypeToPKAttributeRecord> ZALRINEXProductTypeToPKAttributes { get; set; }
        public HashSet<ZALRINEXProductTypeToPKAttributeRecord> ZALRINEXProductCategoryToPKAttributes { get; set; }

        public string GetSerialization()
        {
            StringBuilder swRecordXml = new StringBuilder();
            // The using block disposes the writer, and the explicit Flush before the block ends
            // ensures everything reaches the StringBuilder before ToString runs after it.
            using (XmlWriter xtwMyXmlTextWriter = XmlWriter.Create(swRecordXml, XmlSettingHelper.GetSettings()))
            {
                xtwMyXmlTextWriter.WriteStartElement("TouchQuoteParameters");
                
                xtwMyXmlTextWriter.WriteStartElement("ZALRINEXProductCategoryID");
                xtwMyXmlTextWriter.WriteAttributeString("Value", ZALRINEXProductCategoryID.ToString());
                xtwMyXmlTextWriter.WriteEndElement();
                xtwMyXmlTextWriter.WriteStartElement("ZALRINEXProductTypeID");
                xtwMyXmlTextWriter.WriteAttributeString("Value", ZALRINEXProductTypeID.ToString());
                xtwMyXmlTextWriter.WriteEndElement();
                
                // Example: TakeOffData null writes nothing, so loading that XML into a fresh
                // object leaves TakeOffData null. An empty list writes an empty TakeOffData
                // element, which loads back as an empty list.
                if (null != TakeOffData) 
                {
                    xtwMyXmlTextWriter.WriteStartElement("TakeOffData");
                    foreach (UnitTakeoffData data in TakeOffData)
                    {
                        data.GetSerialization(xtwMyXmlTextWriter);
                    }
                    xtwMyXmlTextWriter.WriteEndElement();
                }

                // The category set is written before the type set. The order is free because
                // loading dispatches on element names.
                if (ZALRINEXProductCategoryToPKAttributes != null)
                {
                    xtwMyXmlTextWriter.WriteStartElement("ZALRINEXProductCategoryToPKAttributes");
                    foreach (var attribute in ZALRINEXProductCategoryToPKAttributes)
                    {
                        attribute.GetSerialization(xtwMyXmlTextWriter);
                    }
                    xtwMyXmlTextWriter.WriteEndElement();
                }

                if (ZALRINEXProductTypeToPKAttributes != null)
                {
                    xtwMyXmlTextWriter.WriteStartElement("ZALRINEXProductTypeToPKAttributes");
                    foreach (var attribute in ZALRINEXProductTypeToPKAttributes)
                    {
                        attribute.GetSerialization(xtwMyXmlTextWriter);
                    }
                    xtwMyXmlTextWriter.WriteEndElement();
                }

                xtwMyXmlTextWriter.WriteEndElement();
                xtwMyXmlTextWriter.Flush();
            }
            return swRecordXml.ToString();
        }

        /// <summary>
        /// Null or empty input leaves every property unchanged. Otherwise LoadXml throws on
        /// malformed text and int.Parse throws on a non-numeric ID; sections already read before
        /// the failure stay applied.
        /// </summary>
        public void LoadSerialization(string serializedParams)
        {
            if (!string.IsNullOrEmpty(serializedParams))
            {
                XmlDocument ansXmlDoc = new XmlDocument();
                ansXmlDoc.LoadXml(serializedParams);
                foreach (XmlNode childNode in ansXmlDoc.DocumentElement.ChildNodes)
                {
                    if (childNode.NodeType == XmlNodeType.Element)
                    {
                        switch (childNode.Name)
                        {
                            case "ZALRINEXProductCategoryID":
                                {
                                    ZALRINEXProductCategoryID = int.Parse(XmlUtilities.GetAttrValue(childNode));
                                    break;
                                }
                            case "ZALRINEXProductTypeID":
                                {
                                    ZALRINEXProductTypeID = int.Parse(XmlUtilities.GetAttrValue(childNode));
                                    break;
                                }
                            case "TakeOffData":
                                {
                                    if (childNode.ChildNodes != null)
                                    {
                                        // An existing list is cleared and reused rather than
                                        // replaced, so any other holder of the same list object
                                        // sees the loaded contents.
                                        if (TakeOffData == null)
                                        {
                                            TakeOffData = new List<UnitTakeoffData>();
                                        }
                                        else
                                        {
                                            TakeOffData.Clear();
                                        }
                                        foreach (XmlNode takeOffNode in childNode.ChildNodes)
                                        {
                                            // Only UnitTakeoffData elements become entries; text,
                                            // comments and other elements inside the section are
                                            // skipped.
                                            if (takeOffNode.NodeType == XmlNodeType.Element && takeOffNode.Name == "UnitTakeoffData")
                                            {
                                                UnitTakeoffData takeOffData = new UnitTakeoffData();
                                                takeOffData.LoadSerialization(takeOffNode);
                                                TakeOffData.Add(takeOffData);
                                            }
                                        }
                                    }
                                    break;
                                }
                            case "ZALRINEXProductCategoryToPKAttributes":
                                {
                                    if (childNode.ChildNodes != null)
                                    {
                                        // As with TakeOffData, an existing set is cleared and
                                        // refilled in place rather than replaced.
                                        if (ZALRINEXProductCategoryToPKAttributes == null)
                                        {
                                            ZALRINEXProductCategoryToPKAttributes = new HashSet<ZALRINEXProductTypeToPKAttributeRecord>();
                                        }
                                        else
                                        {
                                            ZALRINEXProductCategoryToPKAttributes.Clear();
                                        }
                                        foreach (XmlNode attributeNode in childNode.ChildNodes)
                                        {
                                            // Only elements named
                                            // ZALRINEXProductTypeToPKAttributeRecord count; any other
                                            // child inside the section is skipped.
                                            if (attributeNode.NodeType == XmlNodeType.Element && attributeNode.Name == "ZALRINEXProductTypeToPKAttributeRecord")
                                            {
                                                ZALRINEXProductTypeToPKAttributeRecord attributes = new ZALRINEXProductTypeToPKAttributeRecord();
                                                attributes.LoadSerialization(attributeNode);
                                                ZALRINEXProductCategoryToPKAttributes.Add(attributes);
                                            }
                                        }
                                    }
                                    break;
                                }
                            case "ZALRINEXProductTypeToPKAttributes":
                                {
                                    if (childNode.ChildNodes != null)
                                    {
                                        // Same rebuild as the category section, filling the type
                                        // set instead.
                                        if (ZALRINEXProductTypeToPKAttributes == null)
                                        {
                                            ZALRINEXProductTypeToPKAttributes = new HashSet<ZALRINEXProductTypeToPKAttributeRecord>();
                                        }
                                        else
                                        {
                                            ZALRINEXProductTypeToPKAttributes.Clear();
                                        }
                                        foreach (XmlNode attributeNode in childNode.ChildNodes)
                                        {
                                            if (attributeNode.NodeType == XmlNodeType.Element && attributeNode.Name == "ZALRINEXProductTypeToPKAttributeRecord")
                                            {
                                                ZALRINEXProductTypeToPKAttributeRecord attributes = new ZALRINEXProductTypeToPKAttributeRecord();
                                                attributes.LoadSerialization(attributeNode);
                                                ZALRINEXProductTypeToPKAttributes.Add(attributes);
                                            }
                                        }
                                    }
                                    break;
                                }
                        }
                    }
                }
            }
        }
    }
}
