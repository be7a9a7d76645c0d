namespace WeltaRia
{
    /// <summary>Raised to the vendor system with a QuoteOutputData serialization when a quote it asked for is closed.</summary>
    public delegate void OnQuoteClosed(string OutputData);
}
