using System.Xml;

namespace TormeVex
{
    /// <summary>The promotions a configurator offers, written as one PromotionList element.</summary>
    public partial class PromotionList : System.Collections.Generic.List<Promotion>
    {
        public void GetSerialization(XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteStartElement("PromotionList");
            myXmlTextWriter.WriteEndElement();
        }

        public void LoadSerialization(XmlNode RootNode)
        {
        }
    }
}
