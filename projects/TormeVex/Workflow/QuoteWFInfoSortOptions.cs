namespace TormeVex
{
    /// <summary>The orders a user's list of quote workflows can be read in.</summary>
    public enum QuoteWFInfoSortOptions
    {
        QuoteNumber,
        StartDate
    }
}
