using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteDiscount
    {
        /// <summary>Writes the discount as a QuoteDiscount element; withValues adds its value and what it applies to.</summary>
        public void GetSerialization(System.Xml.XmlWriter writer, bool withValues)
        {
            writer.WriteStartElement("QuoteDiscount");
            writer.WriteAttributeString("PriceLevel", PriceLevel.ToString());
            writer.WriteAttributeString("ValueType", ValueType.ToString());
            if (withValues)
                writer.WriteString(ModelData.ToXml(this));
            writer.WriteEndElement();
        }

        // Written as attributes above; their enums name no members, which XmlSerializer refuses.
        [System.Xml.Serialization.XmlIgnore]
        public QuoteDiscountPriceLevel PriceLevel { get; set; }
        [System.Xml.Serialization.XmlIgnore]
        public QuoteDiscountValueType ValueType { get; set; }


        public string Name { get; set; }
        public int ID { get; set; }
        public decimal Value { get; set; }
        public bool IncludeCharges { get; set; }
        public bool IncludeSetupCharges { get; set; }

    }
}
