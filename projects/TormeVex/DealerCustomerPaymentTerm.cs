namespace TormeVex
{
    public class DealerCustomerPaymentTerm
    {
    }
}
