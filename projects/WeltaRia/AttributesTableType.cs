namespace WeltaRia
{
    /// <summary>The attribute tables of a brand database.</summary>
    public enum AttributesTableType
    {
        AttrPricing,
        Attributes,
        // the lookups' and the editor's names of the two group tables (AttributesGroup, AttrPricingGroup)
        Configurator = Attributes,
        FailOverToOldFormat = Attributes,
        StandardAttributes = Attributes,
        PricingAttributes = AttrPricing,
    }
}
