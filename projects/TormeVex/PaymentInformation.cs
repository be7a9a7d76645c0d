namespace TormeVex
{
    public class PaymentInformation
    {
    }
}
