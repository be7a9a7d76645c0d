namespace TormeVex
{
    public class PromotionClientDiscountOverride
    {
    }
}
