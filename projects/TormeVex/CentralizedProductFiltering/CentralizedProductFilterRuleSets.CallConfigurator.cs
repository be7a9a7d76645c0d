using System.Collections.Generic;
using System.Xml.Linq;

namespace TormeVex.CentralizedProductFiltering
{
    public partial class CentralizedProductFilterRuleSets
    {
        /// <summary>&lt;CentralizedProductFilterRuleSets&gt; with a &lt;Set Key=".." Version=".."&gt; per set holding its rules (the XML of a list holds only its items).</summary>
        public string GetSerialization()
        {
            XElement root = new XElement("CentralizedProductFilterRuleSets");
            foreach (KeyValuePair<int, CentralizedProductFilterRuleSet> set in this)
                root.Add(new XElement("Set", new XAttribute("Key", set.Key), new XAttribute("Version", set.Value.VersionNumber), XElement.Parse(ModelData.ToXml(set.Value))));
            return root.ToString(SaveOptions.DisableFormatting);
        }
    }
}
