using System.Xml;

namespace TormeVex
{
    /// <summary>The promotions a configurator offers, written as one PromotionList element.</summary>
    [System.Xml.Serialization.XmlRoot("PromotionList")]
    public partial class PromotionList : System.Collections.Generic.List<Promotion>
    {
        public void GetSerialization(XmlWriter myXmlTextWriter)
        {
            myXmlTextWriter.WriteRaw(ModelData.ToXml(this));
        }

        /// <summary>Adds the items of a PromotionList element GetSerialization wrote.</summary>
        public void LoadSerialization(XmlNode RootNode)
        {
            ModelData.FromXml(this, RootNode.OuterXml);
        }
    }
}
