namespace TormeVex
{
    public class QuoteInfo
    {
    }
}
