namespace WeltaRia
{
    /// <summary>How units are put together (the product database's numbering).</summary>
    public enum ProductConfigurations
    {
        Standard,
        NotApplicable,
        None,
        Count,
        Contains
    }
}
