namespace TormeVex
{
    public class ShippingZone
    {
    }
}
