namespace TormeVex
{
    public class QuoteShippingInfo
    {
    }
}
