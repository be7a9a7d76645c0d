namespace TormeVex.Quotation
{
    /// <summary>The header of a quote, kept as its XML.</summary>
    public class clsQuoteHeader
    {
        public string QuoteHeaderXML { get; set; }
    }
}
