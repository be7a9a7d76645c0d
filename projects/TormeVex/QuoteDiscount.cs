namespace TormeVex
{
    public class QuoteDiscount
    {
    }
}
