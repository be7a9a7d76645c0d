using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;

namespace ZALDETIA.User
{
    /// <summary>One right of a security XML: the element's name and its value attribute.</summary>
    public class SecurityAttribute
    {
        public SecurityAttribute(string name, int value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; set; }
        public int Value { get; set; }
    }

    /// <summary>The rights of a security XML; a user's also keeps its configurator blocks as they stand.</summary>
    public class SecurityAttributeList : List<SecurityAttribute>
    {
        public string ConfiguratorXML { get; set; }
        public string ConfiguratorNameValueXML { get; set; }
    }

    /// <summary>Reads a security XML into its rights and writes them back.</summary>
    public static partial class UserSecurityParser
    {
        /// <summary>
        /// The rights of the XML (none for a null or empty one); an element whose first attribute
        /// is not a number is dropped. Only a user's Configurators and ConfiguratorNameValues
        /// blocks are kept, to be written back unchanged.
        /// </summary>
        public static SecurityAttributeList ParseSecurityXML(string xml, bool isUser)
        {
            SecurityAttributeList list = new SecurityAttributeList();
            if (string.IsNullOrEmpty(xml))
                return list;

            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.XmlResolver = null;
            xmlDoc.LoadXml(xml);
            foreach (XmlNode childNode in xmlDoc.DocumentElement.ChildNodes)
            {
                if (childNode.Name == "Configurators" || childNode.Name == "ConfiguratorNameValues")
                {
                    if (isUser && childNode.Name == "Configurators")
                        list.ConfiguratorXML = childNode.OuterXml;
                    else if (isUser)
                        list.ConfiguratorNameValueXML = childNode.OuterXml;
                    continue;
                }
                int value;
                if (childNode.Attributes == null || childNode.Attributes.Count == 0 || !int.TryParse(childNode.Attributes[0].Value, out value))
                    continue;
                list.Add(new SecurityAttribute(childNode.Name, value));
            }
            return list;
        }

        /// <summary>The security XML of the rights, with the configurator blocks the list keeps.</summary>
        public static string CreateSecurityXML(SecurityAttributeList list)
        {
            StringBuilder builder = new StringBuilder();
            using (XmlWriter writer = XmlWriter.Create(builder, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                writer.WriteStartElement("ZALDETIASecurity");
                foreach (SecurityAttribute attribute in list)
                {
                    writer.WriteStartElement(attribute.Name);
                    writer.WriteAttributeString("value", attribute.Value.ToString());
                    writer.WriteEndElement();
                }
                if (list.ConfiguratorXML != null)
                    writer.WriteRaw(list.ConfiguratorXML);
                if (list.ConfiguratorNameValueXML != null)
                    writer.WriteRaw(list.ConfiguratorNameValueXML);
                writer.WriteEndElement();
            }
            return builder.ToString();
        }
    }
}
