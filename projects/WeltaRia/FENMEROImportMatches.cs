using System.Collections.Generic;
using System.Xml;

namespace WeltaRia
{
    /// <summary>
    /// The values an import condition matches, written as one Match element each inside an
    /// element whose name the caller supplies.
    /// </summary>
    public class FENMEROImportMatches : List<string>
    {
        public void GetSerialization(string elementName, XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteStartElement(elementName);
            foreach (string item in this)
            {
                myXmlTextWriter.WriteElementString("Match", item);
            }
            myXmlTextWriter.WriteEndElement();
        }

        public void LoadSerialization(XmlNode node)
        {
            foreach (XmlNode childNode in node.SelectNodes("Match"))
            {
                this.Add(childNode.InnerText);
            }
        }
    }
}
