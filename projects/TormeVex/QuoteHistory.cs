namespace TormeVex
{
    public class QuoteHistory
    {
    }
}
