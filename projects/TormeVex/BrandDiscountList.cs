/*
 * Keeps a float discount per brand name and round-trips it as XML. GetSerialization writes one
 * BrandDiscount element per entry under a BrandDiscounts root, and LoadSerialization replaces the
 * contents with the elements it finds.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;

namespace TormeVex
{
    /// <summary>A contact's discount for each brand, by brand name.</summary>
    public class BrandDiscountList : Dictionary<string, float>
    {
        /// <summary>The discounts in the form LoadSerialization reads.</summary>
        public string GetSerialization()
        {
            System.Text.StringBuilder xml = new System.Text.StringBuilder();
            // The writer must be disposed before the builder is read, because disposing flushes
            // its buffered output.
            using (System.Xml.XmlWriter writer = System.Xml.XmlWriter.Create(xml, new System.Xml.XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                writer.WriteStartElement("BrandDiscounts");
                foreach (KeyValuePair<string, float> discount in this)
                {
                    writer.WriteStartElement("BrandDiscount");
                    writer.WriteAttributeString("Brand", discount.Key);
                    // Invariant culture keeps the decimal point, so 0.15 is written as "0.15" in
                    // any locale.
                    writer.WriteAttributeString("Discount", discount.Value.ToString(System.Globalization.CultureInfo.InvariantCulture));
                    writer.WriteEndElement();
                }
                writer.WriteEndElement();
            }
            return xml.ToString();
        }

        /// <summary>Reads &lt;BrandDiscounts&gt;&lt;BrandDiscount Brand=".." Discount=".."/&gt;...</summary>
        public void LoadSerialization(string xml)
        {
            // Clearing first means entries absent from the XML are dropped.
            Clear();
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            foreach (XmlElement discount in doc.GetElementsByTagName("BrandDiscount"))
            {
                // A repeated brand keeps its last discount, and malformed XML or a bad number
                // throws.
                this[discount.GetAttribute("Brand")] = float.Parse(discount.GetAttribute("Discount"), CultureInfo.InvariantCulture);
            }
        }
    }
}
