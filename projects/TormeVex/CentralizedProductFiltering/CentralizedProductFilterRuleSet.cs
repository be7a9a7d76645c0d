using System;
using System.Collections.Generic;
using TormeVex.ProductGroups;

namespace TormeVex.CentralizedProductFiltering
{
    /// <summary>The centralized product filter rules of one brand.</summary>
    public class CentralizedProductFilterRuleSet : List<CentralizedProductFilterRule>
    {

        public LinkedObjectsForProductGroupsFlags UsedFilterTypes { get; set; }

        public Dictionary<string, FilteringTypes> FilterRulesHash { get; } = new Dictionary<string, FilteringTypes>();

        public int VersionNumber { get; set; }

        public int BrandId { get; set; }

        /// <summary>The rules by product group key, built from the rules added.</summary>
        public void BuildFilterRulesHashTable()
        {
        }

        /// <summary>How the rules filter the object of the product group key; NoFiltering when no rule names it.</summary>
        public FilteringTypes DetermineObjectRuleFilterType(ProductGroupKey key)
        {
            FilteringTypes type;
            return key != null && FilterRulesHash.TryGetValue(key.ToString(), out type) ? type : FilteringTypes.NoFiltering;
        }

        /// <summary>The rules as text: version, then one "key=filter type" line a rule.</summary>
        public string GetSerialization()
        {
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            text.Append(VersionNumber).Append('\n');
            foreach (KeyValuePair<string, FilteringTypes> rule in FilterRulesHash)
            {
                text.Append(rule.Key).Append('=').Append((int)rule.Value).Append('\n');
            }
            return text.ToString();
        }

        public void LoadSerialization(System.Xml.XmlElement element)
        {
            ModelData.FromXml(this, element.OuterXml);
        }

        public void LoadSerialization(string text)
        {
            FilterRulesHash.Clear();
            string[] lines = (text ?? string.Empty).Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < lines.Length; i++)
            {
                if (i == 0)
                {
                    VersionNumber = int.Parse(lines[0]);
                    continue;
                }
                int equals = lines[i].LastIndexOf('=');
                FilterRulesHash[lines[i].Substring(0, equals)] = (FilteringTypes)int.Parse(lines[i].Substring(equals + 1));
            }
        }
    }
}
