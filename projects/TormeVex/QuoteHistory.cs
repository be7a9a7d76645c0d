using System.Text;
using System.Xml;

namespace TormeVex
{
    /// <summary>The history snapshot of a quote's header, stored as XML with the quote (the form of HistoryGroups).</summary>
    public class QuoteHistory
    {
        public HistoryGroups History { get; } = new HistoryGroups();

        public string GetSerialization()
        {
            StringBuilder xml = new StringBuilder();
            using (XmlWriter writer = XmlWriter.Create(xml, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                writer.WriteStartElement("QuoteHistory");
                History.Write(writer);
                writer.WriteEndElement();
            }
            return xml.ToString();
        }

        public void LoadSerialization(string xml)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            History.Read(doc.DocumentElement);
        }
    }
}
