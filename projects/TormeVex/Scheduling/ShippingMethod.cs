namespace TormeVex.Scheduling
{
    public class ShippingMethod
    {
    }
}
