using System.Collections;
using System.Xml;

namespace ZALDETIA.InventoryManager
{
    /// <summary>An item and quantity taken from inventory for a line item (its allocation).
    /// LoadSerialization reads the "inventory" list a line item's XML holds.</summary>
    public class InventoryContainer
    {
        public string ID { get; set; } = string.Empty;
        public string Code { get; set; } = string.Empty;
        public decimal Quantity { get; set; }

        /// <summary>The items of the XML's "item" elements (ID, Code and Quantity children or attributes).</summary>
        public static ArrayList LoadSerialization(string sXml)
        {
            ArrayList items = new ArrayList();
            if (string.IsNullOrEmpty(sXml))
                return items;
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(sXml);
            foreach (XmlNode node in doc.SelectNodes("//item"))
            {
                items.Add(new InventoryContainer
                {
                    ID = Value(node, "ID"),
                    Code = Value(node, "Code"),
                    Quantity = decimal.Parse(Value(node, "Quantity") is string q && q.Length > 0 ? q : "0", System.Globalization.CultureInfo.InvariantCulture)
                });
            }
            return items;
        }

        private static string Value(XmlNode node, string name)
        {
            XmlNode child = node.SelectSingleNode(name);
            if (child != null)
                return child.InnerText;
            XmlAttribute attribute = node.Attributes?[name];
            return attribute != null ? attribute.Value : string.Empty;
        }
    }
}
