/*
 * Holds one attribute record, made of four optional IDs and a flag marking the shape as an
 * exclusion, and gives it its own XML form. GetSerialization writes a
 * ZALRINEXProductTypeToPKAttributeRecord element with one child per ID that has a value, plus
 * ShapeIsExclusion, which is always written. LoadSerialization reads the same children back by
 * name. The class keeps default reference equality, so comparison by value goes through
 * ZALRINEXProductTypeToPKAttributeRecordComparer.
 */
using System;
using System.Xml;
using TormeVex;

namespace WeltaRia
{
    public class ZALRINEXProductTypeToPKAttributeRecord : object
    {
        public ZALRINEXProductTypeToPKAttributeRecord()
        {
            // Unset IDs stay null, and GetSerialization then writes no element for them.
            this.PKProductTypeID = null;
            this.BasePKProductTypeID = null;
            this.ShapeID = null;
            this.ProductConfigurationID = null;
            this.ShapeIsExclusion = false;
        }

        public ZALRINEXProductTypeToPKAttributeRecord(Int32? pkProductType, Int32? basePKProductType, Int32? shapeID, Int32? productConfigurationID, Boolean shapeIsExclusion)
        {
            this.PKProductTypeID = pkProductType;
            this.BasePKProductTypeID = basePKProductType;
            this.ShapeID = shapeID;
            this.ProductConfigurationID = productConfigurationID;
            this.ShapeIsExclusion = shapeIsExclusion;
        }

        public Int32? PKProductTypeID { get; set; }
        public Int32? BasePKProductTypeID { get; set; }
        public Int32? ShapeID { get; set; }
        public Int32? ProductConfigurationID { get; set; }
        public Boolean ShapeIsExclusion { get; set; }

        public void GetSerialization(XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteStartElement("ZALRINEXProductTypeToPKAttributeRecord");

            // A null ID writes no element, and on load a missing element leaves the property as it
            // is, so a fresh record reads it back as null.
            if (this.PKProductTypeID.HasValue)
            {
                myXmlTextWriter.WriteStartElement("PKProductTypeID");
                myXmlTextWriter.WriteAttributeString("Value", this.PKProductTypeID.Value.ToString());
                myXmlTextWriter.WriteEndElement();
            }
            if (this.BasePKProductTypeID.HasValue)
            {
                myXmlTextWriter.WriteStartElement("BasePKProductTypeID");
                myXmlTextWriter.WriteAttributeString("Value", this.BasePKProductTypeID.Value.ToString());
                myXmlTextWriter.WriteEndElement();
            }
            if (this.ShapeID.HasValue)
            {
                myXmlTextWriter.WriteStartElement("ShapeID");
                myXmlTextWriter.WriteAttributeString("Value", this.ShapeID.Value.ToString());
                myXmlTextWriter.WriteEndElement();
            }
            if (this.ProductConfigurationID.HasValue)
            {
                myXmlTextWriter.WriteStartElement("ProductConfigurationID");
                myXmlTextWriter.WriteAttributeString("Value", this.ProductConfigurationID.Value.ToString());
                myXmlTextWriter.WriteEndElement();
            }

            myXmlTextWriter.WriteStartElement("ShapeIsExclusion");
            // bool.ToString yields True or False, which bool.Parse in LoadSerialization accepts.
            myXmlTextWriter.WriteAttributeString("Value", this.ShapeIsExclusion.ToString());
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// A null node does nothing. int.Parse and bool.Parse throw on text they cannot read, and
        /// fields assigned before the failing child keep their new values.
        /// </summary>
        public void LoadSerialization(System.Xml.XmlNode node)
        {
            if (node != null && node.ChildNodes != null)
            {
                foreach (System.Xml.XmlNode childNode in node.ChildNodes)
                {
                    if (childNode.NodeType == System.Xml.XmlNodeType.Element)
                    {
                        switch (childNode.Name)
                        {
                            case "PKProductTypeID": { this.PKProductTypeID = int.Parse(XmlUtilities.GetAttrValue(childNode)); break; }
                            case "BasePKProductTypeID": { this.BasePKProductTypeID = int.Parse(XmlUtilities.GetAttrValue(childNode)); break; }
                            case "ShapeID": { this.ShapeID = int.Parse(XmlUtilities.GetAttrValue(childNode)); break; }
                            case "ProductConfigurationID": { this.ProductConfigurationID = int.Parse(XmlUtilities.GetAttrValue(childNode)); break; }
                            case "ShapeIsExclusion": { this.ShapeIsExclusion = bool.Parse(XmlUtilities.GetAttrValue(childNode)); break; }
                        }
                    }
                }
            }
        }
    }
}
