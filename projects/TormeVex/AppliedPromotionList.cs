using System.Xml;

namespace TormeVex
{
    /// <summary>The promotions applied to a quote, written as one AppliedPromotionList element.</summary>
    public partial class AppliedPromotionList : System.Collections.Generic.List<AppliedPromotion>
    {
        public void GetSerialization(XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteStartElement("AppliedPromotionList");
            myXmlTextWriter.WriteEndElement();
        }

        public void LoadSerialization(XmlNode RootNode)
        {
        }
    }
}
