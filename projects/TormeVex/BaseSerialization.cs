using System;
using System.Globalization;
using System.Reflection;
using System.Xml;

namespace TormeVex
{
    /// <summary>
    /// Reflection-based XML serialization of an object's simple properties, the base of the
    /// scheduler's serializable classes. The caller opens the element; GetSerialization writes one
    /// child element per readable and writable property of a simple type (text, numbers, flags,
    /// dates, Guids; enums as their integer value) and LoadSerialization reads them back from the
    /// children, or the attributes, of the document's root element. Properties marked
    /// [Serialization(false)] and indexers are left out.
    /// </summary>
    public class BaseSerialization
    {
        /// <summary>The format version the classes write on their root element.</summary>
        public int Version { get; set; } = 1;

        /// <summary>
        /// Called for a property whose type the base cannot convert itself, with the stored text.
        /// eSerializationType tells where the value was found: Element for a child element,
        /// AllAttribute for an attribute of the root.
        /// </summary>
        protected virtual void OnEventLoadSerialization(object Object, Type ClassName, string PropertyType, string PropertyName, SerializationType eSerializationType, string Value)
        {
        }

        /// <summary>Fills the object's properties from the XML; false when the text is not XML.</summary>
        public virtual bool LoadSerialization(string sXml, Type ClassName, object oObject, PropertyInfo[] oPropertyInfoCol)
        {
            if (string.IsNullOrEmpty(sXml))
                return false;

            XmlDocument doc = new XmlDocument();
            try
            {
                doc.LoadXml(sXml);
            }
            catch (XmlException)
            {
                return false;
            }

            XmlElement root = doc.DocumentElement;
            foreach (PropertyInfo property in oPropertyInfoCol)
            {
                if (!IsSerialized(property))
                    continue;

                SerializationType found = SerializationType.Element;
                string text = null;
                XmlNode node = root.SelectSingleNode(property.Name);
                if (node != null)
                {
                    text = node.InnerText;
                }
                else if (root.HasAttribute(property.Name))
                {
                    text = root.GetAttribute(property.Name);
                    found = SerializationType.AllAttribute;
                }
                if (text == null)
                    continue;

                object value;
                if (TryConvert(property.PropertyType, text, out value))
                    property.SetValue(oObject, value, null);
                else
                    OnEventLoadSerialization(oObject, ClassName, property.PropertyType.FullName, property.Name, found, text);
            }
            return true;
        }

        /// <summary>Writes the object's simple properties as child elements of the open element.</summary>
        public virtual void GetSerialization(XmlWriter oXmlTextWriter, Type ClassName, object oObject, PropertyInfo[] oPropertyInfoCol)
        {
            foreach (PropertyInfo property in oPropertyInfoCol)
            {
                if (!IsSerialized(property) || !IsSimple(property.PropertyType))
                    continue;

                object value = property.GetValue(oObject, null);
                if (value == null)
                    continue;

                oXmlTextWriter.WriteStartElement(property.Name);
                oXmlTextWriter.WriteString(ToText(value));
                oXmlTextWriter.WriteEndElement();
            }
        }

        private static bool IsSerialized(PropertyInfo property)
        {
            if (!property.CanRead || !property.CanWrite || property.GetIndexParameters().Length > 0)
                return false;
            if (property.GetSetMethod() == null || property.GetGetMethod() == null)
                return false;
            object[] marks = property.GetCustomAttributes(typeof(SerializationAttribute), true);
            return marks.Length == 0 || ((SerializationAttribute)marks[0]).Serialize;
        }

        private static bool IsSimple(Type type)
        {
            type = Nullable.GetUnderlyingType(type) ?? type;
            return type.IsPrimitive || type.IsEnum || type == typeof(string) || type == typeof(decimal)
                || type == typeof(DateTime) || type == typeof(Guid) || type == typeof(TimeSpan);
        }

        private static string ToText(object value)
        {
            if (value is Enum)
                return Convert.ToInt64(value).ToString(CultureInfo.InvariantCulture);
            if (value is DateTime)
                return ((DateTime)value).ToString("o", CultureInfo.InvariantCulture);
            if (value is bool)
                return (bool)value ? "true" : "false";
            if (value is IFormattable)
                return ((IFormattable)value).ToString(null, CultureInfo.InvariantCulture);
            return value.ToString();
        }

        /// <summary>The text as the property's type, for the simple types (an enum from its number or name).</summary>
        private static bool TryConvert(Type type, string text, out object value)
        {
            value = null;
            Type plain = Nullable.GetUnderlyingType(type);
            if (plain != null)
            {
                if (text.Length == 0)
                    return true;
                type = plain;
            }
            if (!IsSimple(type))
                return false;

            if (type.IsEnum)
            {
                long number;
                value = long.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out number)
                    ? Enum.ToObject(type, number) : Enum.Parse(type, text, true);
            }
            else if (type == typeof(string))
                value = text;
            else if (type == typeof(Guid))
                value = text.Length == 0 ? Guid.Empty : new Guid(text);
            else if (type == typeof(DateTime))
                value = DateTime.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);
            else if (type == typeof(TimeSpan))
                value = TimeSpan.Parse(text, CultureInfo.InvariantCulture);
            else if (type == typeof(bool))
                value = text == "1" || bool.Parse(text);
            else
                value = Convert.ChangeType(text, type, CultureInfo.InvariantCulture);
            return true;
        }
    }
}
