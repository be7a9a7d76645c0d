namespace TormeVex
{
    public class PromotionDiscount
    {
    }
}
