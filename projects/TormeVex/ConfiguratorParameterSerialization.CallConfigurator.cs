/*
 * ToXml and FromXml are the two halves of one round trip. Element names are property names, and
 * the root takes the type's name, which FromXml never checks. FromXml matches each element to a
 * property of the target by name. A property that was null or of an unsupported type produces no
 * element, so FromXml leaves that property at whatever the target already holds.
 */
using System;
using System.Globalization;
using System.Reflection;
using System.Xml.Linq;

namespace TormeVex
{
    /// <summary>
    /// How the configurator's parameter objects cross an AppDomain as text: one element per public
    /// read-write property; a value that has GetSerialization/LoadSerialization (a line item master,
    /// a rule list) goes as its own serialization, a plain value (text, number, flag, enum, Guid,
    /// date) as its invariant text. Other values stay in their own AppDomain.
    /// </summary>
    public static class ConfiguratorParameterSerialization
    {
        public static string ToXml(object source)
        {
            // The root is named after the runtime type, so XML written from one type loads into
            // any type with matching property names.
            XElement root = new XElement(source.GetType().Name);
            foreach (PropertyInfo property in source.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                // Read-only and write-only properties and indexers are skipped, because FromXml
                // could not set them back.
                if (!property.CanRead || !property.CanWrite || property.GetIndexParameters().Length > 0)
                    continue;
                object value = property.GetValue(source, null);
                // A null value writes no element, so after a load the target keeps its own value
                // instead of becoming null.
                if (value == null)
                    continue;
                // For an int? property the checks below run on int, so a nullable that has a value
                // takes the same branch as its plain type.
                Type type = Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType;
                MethodInfo serialize = type.GetMethod("GetSerialization", Type.EmptyTypes);
                // The type's own serialization wins over the plain check.
                if (serialize != null && serialize.ReturnType == typeof(string))
                    root.Add(new XElement(property.Name, (string)serialize.Invoke(value, null)));
                else if (IsPlain(type))
                    root.Add(new XElement(property.Name, Convert.ToString(value, CultureInfo.InvariantCulture)));
            }
            return root.ToString(SaveOptions.DisableFormatting);
        }

        public static void FromXml(object target, string xml)
        {
            // Null or empty text loads nothing and leaves the target as it is.
            if (string.IsNullOrEmpty(xml))
                return;
            XElement root = XElement.Parse(xml);
            foreach (XElement element in root.Elements())
            {
                PropertyInfo property = target.GetType().GetProperty(element.Name.LocalName, BindingFlags.Public | BindingFlags.Instance);
                // An element with no public instance property of that name, or with one that has
                // no setter, is ignored.
                if (property == null || !property.CanWrite)
                    continue;
                Type type = Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType;
                MethodInfo load = type.GetMethod("LoadSerialization", new[] { typeof(string) });
                if (load != null)
                {
                    // The value is built with the type's parameterless constructor, so a type
                    // without one throws here.
                    object value = Activator.CreateInstance(type);
                    load.Invoke(value, new object[] { element.Value });
                    property.SetValue(target, value, null);
                }
                else if (type.IsEnum)
                    property.SetValue(target, Enum.Parse(type, element.Value), null);
                else if (type == typeof(Guid))
                    property.SetValue(target, new Guid(element.Value), null);
                else if (IsPlain(type))
                    property.SetValue(target, Convert.ChangeType(element.Value, type, CultureInfo.InvariantCulture), null);
            }
        }

        private static bool IsPlain(Type type)
        {
            // Enum and Guid count as plain for ToXml, but FromXml handles them in earlier
            // branches.
            return type.IsPrimitive || type.IsEnum || type == typeof(string) || type == typeof(Guid)
                || type == typeof(DateTime) || type == typeof(decimal);
        }
    }
}
