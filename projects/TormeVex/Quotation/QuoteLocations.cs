namespace TormeVex.Quotation
{
    /// <summary>Where a quote is kept; stored as an int.</summary>
    public enum QuoteLocations
    {

    }
}
