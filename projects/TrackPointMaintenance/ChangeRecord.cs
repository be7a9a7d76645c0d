/*
 * Serializes an old/new value pair as a ChangeRecord element, writing it into the caller's writer
 * and also returning a separate copy as a string.
 */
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
            WriteRecord(w);

            var sb = new StringBuilder();
            // Fragment conformance without a declaration allows a lone element; disposing the
            // writer flushes it into sb before reading.
            using (XmlWriter xw = XmlWriter.Create(sb, new XmlWriterSettings { OmitXmlDeclaration = true, ConformanceLevel = ConformanceLevel.Fragment }))
            {
                WriteRecord(xw);
            }

            return sb.ToString();
        }

        private void WriteRecord(XmlWriter w)
        {
            w.WriteStartElement("ChangeRecord");
            w.WriteElementString("OldValue", OldValue);
            w.WriteElementString("NewValue", NewValue);
            w.WriteEndElement();
        }

        public ChangeRecord()
        {
            // Empty strings make a default record emit empty OldValue and NewValue elements.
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
