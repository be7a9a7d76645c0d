using System.Xml;

namespace TormeVex
{
    /// <summary>The client a configurator works for, written as one clientinfo element.</summary>
    public class ClientInfo
    {
        public void GetSerialization(XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteStartElement("clientinfo");
            myXmlTextWriter.WriteEndElement();
        }

        public void LoadSerialization(XmlNode RootNode)
        {
        }
    }
}
