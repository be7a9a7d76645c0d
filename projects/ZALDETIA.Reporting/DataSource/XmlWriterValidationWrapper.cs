// The report data writer (ZALDETIA.Reporting.DataSource), which no given file holds: the members TalsaVel's PDF
// export calls. It writes through the XmlWriter it is given, leaving out of each text the characters
// XML cannot hold, so that a line's own text (a room, a quote number) cannot stop the data file.
using System.Text;
using System.Xml;

namespace ZALDETIA.Reporting.DataSource
{
    public class XmlWriterValidationWrapper
    {
        private readonly XmlWriter m_oWriter;

        public XmlWriterValidationWrapper(XmlWriter Writer)
        {
            m_oWriter = Writer;
        }

        public void WriteStartElement(string LocalName)
        {
            m_oWriter.WriteStartElement(LocalName);
        }

        public void WriteAttributeString(string LocalName, string Value)
        {
            m_oWriter.WriteAttributeString(LocalName, Valid(Value));
        }

        public void WriteString(string Text)
        {
            m_oWriter.WriteString(Valid(Text));
        }

        public void WriteEndElement()
        {
            m_oWriter.WriteEndElement();
        }

        /// <summary>The text without the characters XML cannot hold (a surrogate pair stays).</summary>
        private static string Valid(string Text)
        {
            if (Text == null)
                return null;
            StringBuilder sValid = new StringBuilder(Text.Length);
            for (int i = 0; i < Text.Length; i++)
            {
                if (XmlConvert.IsXmlChar(Text[i]))
                    sValid.Append(Text[i]);
                else if (i + 1 < Text.Length && XmlConvert.IsXmlSurrogatePair(Text[i + 1], Text[i]))
                    sValid.Append(Text, i++, 2);
            }
            return sValid.ToString();
        }
    }
}
