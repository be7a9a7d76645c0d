namespace TormeVex
{
    public class QuoteDiscountItemLevelTotal
    {
    }
}
