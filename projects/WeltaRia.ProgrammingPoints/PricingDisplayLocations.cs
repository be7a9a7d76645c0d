namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Where a price that a PricingDisplayControl hook may override is shown.</summary>
    public enum PricingDisplayLocations
    {
        LineItem
    }
}
