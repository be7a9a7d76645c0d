namespace TormeVex.Quotation
{
    /// <summary>The kind of a quote; a two-step quote is priced through a distributor.</summary>
    public enum QuoteTypes
    {
        Standard = 0,
        TwoStep,
        Dealer,
        Transfer
    }
}
