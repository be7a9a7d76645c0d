/*
 * Adds text overloads that parse a string into an XmlDocument and hand its root element to the
 * node-based LoadSerialization.
 */
using System.Xml;

namespace TormeVex
{
    public partial class ClientInfo
    {
        /// <summary>Reads what GetSerialization() wrote, as text.</summary>
        public void LoadSerialization(string serialization)
        {
            XmlDocument doc = new XmlDocument();
            // Empty or malformed text throws an XmlException here, before any member is read.
            doc.LoadXml(serialization);
            LoadSerialization(doc.DocumentElement);
        }
    }

    public partial class PromotionList
    {
        /// <summary>Reads what GetSerialization() wrote, as text.</summary>
        public void LoadSerialization(string serialization)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(serialization);
            LoadSerialization(doc.DocumentElement);
        }
    }
}
