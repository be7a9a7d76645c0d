using System;
using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>The brand's configurator settings, by name.</summary>
    public class ConfigNameValue
    {

        /// <summary>The settings of the user's configurator security XML: each element's attributes Name and Value (or each attribute of the root).</summary>
        public ConfigNameValue(string configuratorSecurityXML)
        {
            if (string.IsNullOrWhiteSpace(configuratorSecurityXML))
            {
                return;
            }
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.LoadXml(configuratorSecurityXML);
            foreach (System.Xml.XmlAttribute attribute in doc.DocumentElement.Attributes)
            {
                Values[attribute.Name] = attribute.Value;
            }
            foreach (System.Xml.XmlNode node in doc.DocumentElement.ChildNodes)
            {
                System.Xml.XmlElement element = node as System.Xml.XmlElement;
                if (element != null && element.HasAttribute("Name"))
                {
                    Values[element.GetAttribute("Name")] = element.GetAttribute("Value");
                }
            }
        }

        public System.Collections.Generic.Dictionary<string, string> Values { get; } = new System.Collections.Generic.Dictionary<string, string>(System.StringComparer.OrdinalIgnoreCase);
    }
}
