using System.IO;
using System.Xml.Serialization;

namespace TormeVex.Serialization
{
    /// <summary>An object written as XML and read back (WindowAndDoorConfigurator keeps the QA snapshots so).</summary>
    public static class SerializationExtensions
    {
        public static string SerializeObject<T>(this T value)
        {
            using (var writer = new StringWriter())
            {
                new XmlSerializer(typeof(T)).Serialize(writer, value);
                return writer.ToString();
            }
        }

        /// <summary>The object the XML holds; the object it is called on only names its type.</summary>
        public static T DeserializeObject<T>(this T value, string xml)
        {
            using (var reader = new StringReader(xml))
            {
                return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
            }
        }
    }
}
