using System;
using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>The brand's configurator settings, by name.</summary>
    public class ConfigNameValue
    {

        /// <summary>The settings of the user's configurator security XML: each ConfiguratorNameValues/ConfiguratorNameValue's Name and Value (the form ZALDETIA.PKTesting, ZALDETIA.AdministrativeUI and WeltaRiaEditor.Screens keep).</summary>
        public ConfigNameValue(string configuratorSecurityXML)
        {
            if (string.IsNullOrWhiteSpace(configuratorSecurityXML))
            {
                return;
            }
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.LoadXml(configuratorSecurityXML);
            foreach (System.Xml.XmlNode node in doc.DocumentElement.SelectNodes("ConfiguratorNameValues/ConfiguratorNameValue[Name]"))
            {
                System.Xml.XmlNode value = node.SelectSingleNode("Value");
                Values[node.SelectSingleNode("Name").InnerText] = value == null ? string.Empty : value.InnerText;
            }
        }

        public System.Collections.Generic.Dictionary<string, string> Values { get; } = new System.Collections.Generic.Dictionary<string, string>(System.StringComparer.OrdinalIgnoreCase);
    }
}
