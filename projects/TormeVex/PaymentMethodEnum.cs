namespace TormeVex
{
    public enum PaymentMethodEnum
    {
    }
}
