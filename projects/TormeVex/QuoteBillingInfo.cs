namespace TormeVex
{
    public class QuoteBillingInfo
    {
    }
}
