namespace WeltaRia
{
    /// <summary>The attribute tables of a brand database.</summary>
    public enum AttributesTableType
    {
        AttrPricing,
        Configurator,
        Attributes,
        FailOverToOldFormat,
        PricingAttributes,
        StandardAttributes,
    }
}
