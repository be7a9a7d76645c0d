namespace TormeVex
{
    public class QuoteDiscountPriceLevel
    {
    }
}
