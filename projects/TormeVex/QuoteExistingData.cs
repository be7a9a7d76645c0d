namespace TormeVex
{
    public class QuoteExistingData
    {
    }
}
