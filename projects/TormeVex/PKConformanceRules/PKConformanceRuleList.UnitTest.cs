using System.Xml;
using System.Xml.Serialization;

namespace TormeVex.PKConformanceRules
{
    /// <summary>The unit-test tools' template holds its rules as a PKConformanceRuleList element and reads them back from that node.</summary>
    [XmlRoot("PKConformanceRuleList")]
    public partial class PKConformanceRuleList
    {
        public void LoadSerialization(XmlNode node)
        {
            LoadSerialization(node.OuterXml);
        }
    }
}
