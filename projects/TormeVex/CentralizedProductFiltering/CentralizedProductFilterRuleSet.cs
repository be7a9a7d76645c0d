using System;
using System.Collections.Generic;
namespace TormeVex.CentralizedProductFiltering
{
    public class CentralizedProductFilterRuleSet : List<CentralizedProductFilterRule>
    {
        public void LoadSerialization(System.Xml.XmlElement element)
        {
            ModelData.FromXml(this, element.OuterXml);
        }

        public int VersionNumber { get; set; }

        public int BrandId { get; set; }

    }
}
