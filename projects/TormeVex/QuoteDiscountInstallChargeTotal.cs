namespace TormeVex
{
    public class QuoteDiscountInstallChargeTotal
    {
    }
}
