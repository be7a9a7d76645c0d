/*
 * Parses an XML string into an XmlDocument with a null resolver, so external DTDs and entities are
 * not fetched.
 */
using System.Xml;

namespace WeltaRia.WebCommon
{
    public static class LoadXmlIntoDocument
    {
        public static XmlDocument Load(string xml)
        {
            var doc = new XmlDocument{ XmlResolver = null };
            doc.LoadXml(xml);
            return doc;
        }
    }
}
