namespace TormeVex.Quotation
{
    /// <summary>The layout of the quote rows a quote is loaded from.</summary>
    public enum QuoteRowSchemaVersions
    {
        clsLiveBuildVersion
    }
}
