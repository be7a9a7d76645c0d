namespace WeltaRia
{
    /// <summary>The product type of a unit (the product database's numbering).</summary>
    public enum ProductTypes
    {
        NotSpecified,
        None,
        Count
    }
}
