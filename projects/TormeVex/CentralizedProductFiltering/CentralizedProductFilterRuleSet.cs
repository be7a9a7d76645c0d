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

        /// <summary>The rules as XML (the XML of a list holds only its items), with the set's version and brand as attributes.</summary>
        public string GetSerialization()
        {
            System.Xml.Linq.XElement set = System.Xml.Linq.XElement.Parse(ModelData.ToXml(this));
            set.SetAttributeValue("Version", VersionNumber);
            set.SetAttributeValue("Brand", BrandId);
            return set.ToString(System.Xml.Linq.SaveOptions.DisableFormatting);
        }

        public void LoadSerialization(System.Xml.XmlElement element)
        {
            ModelData.FromXml(this, element.OuterXml);
        }

        public void LoadSerialization(string text)
        {
            System.Xml.Linq.XElement set = System.Xml.Linq.XElement.Parse(text);
            VersionNumber = (int?)set.Attribute("Version") ?? 0;
            BrandId = (int?)set.Attribute("Brand") ?? 0;
            ModelData.FromXml(this, text);
        }
    }
}
