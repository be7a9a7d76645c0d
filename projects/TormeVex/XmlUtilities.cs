using System;
using System.Xml;

namespace TormeVex
{
    /// <summary>Small readers of XML values.</summary>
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

        public static bool TryParseGuid(string text, out Guid value)
        {
            return Guid.TryParse(text, out value);
        }
    }
}
