using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Reflection;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace TormeVex
{
    /// <summary>
    /// What the plain data objects of the server data access share: their XML serialization (the
    /// public read-write properties, as XmlSerializer writes them), filling them from a row or a
    /// data reader by column name, writing them into a DataRow, and whether they hold any data.
    /// </summary>
    public static class ModelData
    {
        /// <summary>The object as XML: one element per public read-write property.</summary>
        public static string ToXml(object source)
        {
            XmlSerializer serializer = new XmlSerializer(source.GetType());
            StringBuilder xml = new StringBuilder();
            using (XmlWriter writer = XmlWriter.Create(xml, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                serializer.Serialize(writer, source);
            }
            return xml.ToString();
        }

        /// <summary>Reads XML that ToXml wrote into the target; an empty text leaves it as it is, and so
        /// does the XML of an object each property it doesn't hold (one the caller set before loading keeps its value).</summary>
        public static void FromXml(object target, string xml)
        {
            if (string.IsNullOrEmpty(xml))
                return;
            XmlSerializer serializer = new XmlSerializer(target.GetType());
            object loaded;
            using (StringReader reader = new StringReader(xml))
            {
                loaded = serializer.Deserialize(reader);
            }
            if (target is IList list)
            {
                foreach (object item in (IList)loaded)
                    list.Add(item);
                return;
            }
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            foreach (PropertyInfo property in target.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (property.CanRead && property.CanWrite && property.GetIndexParameters().Length == 0
                    && (target is IEnumerable || doc.DocumentElement[property.Name] != null || doc.DocumentElement.HasAttribute(property.Name)))
                    property.SetValue(target, property.GetValue(loaded));
            }
        }

        /// <summary>
        /// Sets each writable property of the target whose name is a column of the record to that
        /// column's value; NULL and columns the object doesn't have are skipped.
        /// </summary>
        public static void Fill(object target, IDataRecord record)
        {
            for (int i = 0; i < record.FieldCount; i++)
            {
                if (!record.IsDBNull(i))
                    Set(target, record.GetName(i), record.GetValue(i));
            }
        }

        /// <summary>As Fill, from a DataRow.</summary>
        public static void Fill(object target, DataRow row)
        {
            foreach (DataColumn column in row.Table.Columns)
            {
                if (!row.IsNull(column))
                    Set(target, column.ColumnName, row[column]);
            }
        }

        /// <summary>Writes each property whose name is a column of the row into it (null as DBNull).</summary>
        public static void ToRow(object source, DataRow row)
        {
            foreach (DataColumn column in row.Table.Columns)
            {
                PropertyInfo property = source.GetType().GetProperty(column.ColumnName, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
                if (property != null && property.CanRead && property.GetIndexParameters().Length == 0)
                {
                    object value = property.GetValue(source);
                    row[column] = value == null ? DBNull.Value : (value is Enum ? Convert.ToInt32(value) : value);
                }
            }
        }

        /// <summary>True when any public property holds more than its type's default (an empty text counts as none).</summary>
        public static bool HasData(object source)
        {
            foreach (PropertyInfo property in source.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (!property.CanRead || property.GetIndexParameters().Length != 0)
                    continue;
                object value = property.GetValue(source);
                if (value == null || (value is string text && text.Length == 0) || (value is ICollection collection && collection.Count == 0))
                    continue;
                Type type = property.PropertyType;
                if (type.IsValueType && Nullable.GetUnderlyingType(type) == null && value.Equals(Activator.CreateInstance(type)))
                    continue;
                return true;
            }
            return false;
        }

        private static void Set(object target, string name, object value)
        {
            PropertyInfo property = target.GetType().GetProperty(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
            if (property == null || !property.CanWrite || property.GetIndexParameters().Length != 0)
                return;
            Type type = Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType;
            if (type.IsEnum)
                value = Enum.ToObject(type, Convert.ToInt32(value));
            else if (type == typeof(Guid) && !(value is Guid))
                value = new Guid(value.ToString());
            else if (!type.IsInstanceOfType(value) && value is IConvertible)
                value = Convert.ChangeType(value, type);
            if (type.IsInstanceOfType(value))
                property.SetValue(target, value);
        }
    }
}
