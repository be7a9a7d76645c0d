using System.Collections.Generic;
using System.Globalization;
using System.Xml;

namespace TormeVex
{
    /// <summary>A contact's discount for each brand, by brand name.</summary>
    public class BrandDiscountList : Dictionary<string, float>
    {
        /// <summary>Reads &lt;BrandDiscounts&gt;&lt;BrandDiscount Brand=".." Discount=".."/&gt;...</summary>
        public void LoadSerialization(string xml)
        {
            Clear();
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            foreach (XmlElement discount in doc.GetElementsByTagName("BrandDiscount"))
            {
                this[discount.GetAttribute("Brand")] = float.Parse(discount.GetAttribute("Discount"), CultureInfo.InvariantCulture);
            }
        }
    }
}
