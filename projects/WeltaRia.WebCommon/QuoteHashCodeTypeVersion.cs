namespace WeltaRia.WebCommon
{
    /// <summary>The version of the hash codes computed for a quote's lines.</summary>
    public enum QuoteHashCodeTypeVersion
    {
        Initial,
        Version1
    }
}
