namespace TormeVex.Quotation
{
    /// <summary>The flag a quote is marked with; stored as an int.</summary>
    public enum QuoteFlags
    {
        NoFlag,


    }
}
