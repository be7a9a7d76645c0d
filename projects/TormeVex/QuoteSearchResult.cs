namespace TormeVex
{
    public class QuoteSearchResult
    {
    }
}
