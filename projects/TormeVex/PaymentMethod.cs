namespace TormeVex
{
    public enum PaymentMethod
    {
        NotSet,
    }
}
