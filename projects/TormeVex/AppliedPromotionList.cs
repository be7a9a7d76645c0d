using System.Xml;

namespace TormeVex
{
    /// <summary>The promotions applied to a quote, written as one AppliedPromotionList element.</summary>
    [System.Xml.Serialization.XmlRoot("AppliedPromotionList")]
    public partial class AppliedPromotionList : System.Collections.Generic.List<AppliedPromotion>
    {
        public void GetSerialization(XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteRaw(ModelData.ToXml(this));
        }

        /// <summary>Adds the items of a AppliedPromotionList element GetSerialization wrote.</summary>
        public void LoadSerialization(XmlNode RootNode)
        {
            ModelData.FromXml(this, RootNode.OuterXml);
        }
    }
}
