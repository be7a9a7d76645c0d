using System.Text;
using System.Xml;

namespace TrackPointMaintenance
{
    public class ChangeRecord
    {
        /// <summary>
        /// Take the built change record component and store it into the XML
        /// </summary>
        /// <param name="w">The calling XML container</param>
        public string GetXml(XmlWriter w)
        {
            w.WriteStartElement("ChangeRecord");
            w.WriteElementString("OldValue", OldValue);
            w.WriteElementString("NewValue", NewValue);
            w.WriteEndElement();

            var sb = new StringBuilder();
            using (XmlWriter xw = XmlWriter.Create(sb, new XmlWriterSettings { OmitXmlDeclaration = true, ConformanceLevel = ConformanceLevel.Fragment }))
            {
                xw.WriteStartElement("ChangeRecord");
                xw.WriteElementString("OldValue", OldValue);
                xw.WriteElementString("NewValue", NewValue);
                xw.WriteEndElement();
            }

            return sb.ToString();
        }

        public ChangeRecord()
        {
            OldValue = "";
            NewValue = "";
        }

        public ChangeRecord(string oldValue, string newValue)
        {
            OldValue = oldValue;
            NewValue = newValue;
        }

        public string OldValue { get; set; }

        public string NewValue { get; set; }

    }
}
