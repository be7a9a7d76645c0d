namespace WeltaRia.WebCommon
{
    /// <summary>
    /// The context of an advanced quote search; it travels in XML as its integer value. No
    /// caller names a value.
    /// </summary>
    public enum QuoteSearchContext
    {
    }
}
