/*
 * Turns the agent list into XML and back by reflection over IntegrationObject's public properties,
 * so a property added there is written and read with no change here. Writing turns each value into
 * invariant-culture text, and reading converts that text back by the property's type, so the two
 * methods must stay paired.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Xml;

namespace WeltaRia
{
    /// <summary>
    /// The agents of an <see cref="IntegrationConfiguration"/>, written as an IntegrationObjectList
    /// element holding one IntegrationObject element an agent, each property a child element.
    /// </summary>
    [Serializable]
    public class IntegrationObjectList : List<IntegrationObject>
    {
        public void GetSerialization(XmlWriter writer)
        {
            writer.WriteStartElement("IntegrationObjectList");
            foreach (IntegrationObject item in this)
            {
                writer.WriteStartElement("IntegrationObject");
                foreach (PropertyInfo property in typeof(IntegrationObject).GetProperties())
                {
                    object value = property.GetValue(item, null);
                    // A null value, such as an unset string, writes no element; on loading, that
                    // property keeps its constructor default.
                    if (value != null)
                        writer.WriteElementString(property.Name, Convert.ToString(value, CultureInfo.InvariantCulture));
                }
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
        }

        public void LoadSerialization(XmlNode node)
        {
            foreach (XmlNode itemNode in node.SelectNodes("IntegrationObject"))
            {
                IntegrationObject item = new IntegrationObject();
                foreach (XmlNode valueNode in itemNode.ChildNodes)
                {
                    PropertyInfo property = typeof(IntegrationObject).GetProperty(valueNode.Name);
                    // An element that matches no property is skipped and does not fail the load.
                    if (property == null)
                        continue;
                    Type type = property.PropertyType;
                    string text = valueNode.InnerText;
                    // TimeSpan and enums need their own parsers because Convert.ChangeType cannot
                    // make either from a string; for example, an ObjectType written as Scheduled
                    // comes back through Enum.Parse.
                    object value = type == typeof(TimeSpan) ? TimeSpan.Parse(text, CultureInfo.InvariantCulture)
                        : type.IsEnum ? Enum.Parse(type, text)
                        : Convert.ChangeType(text, type, CultureInfo.InvariantCulture);
                    property.SetValue(item, value, null);
                }
                Add(item);
            }
        }
    }
}
