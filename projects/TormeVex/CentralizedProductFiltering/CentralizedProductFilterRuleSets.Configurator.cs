/*
 * Rebuilds the sets from XML that holds one Set element per brand key.
 */
using System.Linq;
using System.Xml.Linq;

namespace TormeVex.CentralizedProductFiltering
{
    public partial class CentralizedProductFilterRuleSets
    {
        /// <summary>Reads back the sets GetSerialization wrote, by their keys.</summary>
        public void LoadSerialization(string serialization)
        {
            // Cleared first, so null or empty input leaves no sets.
            Clear();
            if (string.IsNullOrEmpty(serialization))
                return;
            foreach (XElement set in XElement.Parse(serialization).Elements("Set"))
            {
                // A missing Key makes the int cast throw; a missing Version reads as 0.
                var ruleSet = new CentralizedProductFilterRuleSet { BrandId = (int)set.Attribute("Key"), VersionNumber = (int?)set.Attribute("Version") ?? 0 };
                // Only the first child element is read as the rule list.
                ModelData.FromXml(ruleSet, set.Elements().First().ToString(SaveOptions.DisableFormatting));
                // Repeated keys: the last Set wins.
                this[(int)set.Attribute("Key")] = ruleSet;
            }
        }
    }
}
