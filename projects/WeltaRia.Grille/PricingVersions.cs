namespace WeltaRia
{
    /// <summary>The pricing rules a brand's data access prices with.</summary>
    public enum PricingVersions
    {
        Default,
        Undefined,
    }
}
