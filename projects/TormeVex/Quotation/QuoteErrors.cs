namespace TormeVex.Quotation
{
    /// <summary>The error a quote is marked with; stored as an int.</summary>
    public enum QuoteErrors
    {
        NoError,


    }
}
