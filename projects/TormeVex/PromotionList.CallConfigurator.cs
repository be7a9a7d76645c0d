/*
 * Returns the XML that GetSerialization(XmlWriter) writes as a string, by running it against an
 * XmlWriter over a StringBuilder.
 */
using System.Text;
using System.Xml;

namespace TormeVex
{
    public partial class PromotionList
    {
        /// <summary>What GetSerialization(XmlWriter) writes, as text.</summary>
        public string GetSerialization()
        {
            StringBuilder xml = new StringBuilder();
            using (XmlWriter writer = XmlWriter.Create(xml, new XmlWriterSettings { OmitXmlDeclaration = true, ConformanceLevel = ConformanceLevel.Fragment }))
            {
                GetSerialization(writer);
            }
            // The builder is read only after the using block, because disposing the writer flushes
            // it into the builder.
            return xml.ToString();
        }
    }
}
