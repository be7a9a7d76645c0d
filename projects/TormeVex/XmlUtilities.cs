using System;
using System.Xml;

namespace TormeVex
{
    /// <summary>Small readers and writers of XML values.</summary>
    public static class XmlUtilities
    {
        /// <summary>The value of the node's attribute at that index, or an empty string when there is none.</summary>
        public static string GetAttrValue(XmlNode node, int index)
        {
            if (node == null || node.Attributes == null || index >= node.Attributes.Count)
            {
                return string.Empty;
            }
            return node.Attributes[index].Value;
        }

        /// <summary>The value of the node's first attribute (its Value), or an empty string when there is none.</summary>
        public static string GetAttrValue(XmlNode node)
        {
            return GetAttrValue(node, 0);
        }

        /// <summary>Writes an element named name holding value in its Value attribute, as GetAttrValue reads it;
        /// an empty value is written only when writeEmpty is set.</summary>
        public static void WriteNodeValueAttr(XmlWriter writer, string name, string value, bool writeEmpty)
        {
            if (string.IsNullOrEmpty(value) && !writeEmpty)
            {
                return;
            }
            writer.WriteStartElement(name);
            writer.WriteAttributeString("Value", value ?? string.Empty);
            writer.WriteEndElement();
        }

        public static bool TryParseGuid(string text, out Guid value)
        {
            return Guid.TryParse(text, out value);
        }
    }
}
