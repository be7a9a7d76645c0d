namespace TormeVex.Quotation
{
    /// <summary>The state of a quote in its life; stored as an int.</summary>
    public enum QuoteStatus
    {
        Nothing,
        RetailSale,
        NotSpecified,
        Revision,
        Cancelled,
        Parked,
        New_quote
    }
}
