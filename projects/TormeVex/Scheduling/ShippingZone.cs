namespace TormeVex.Scheduling
{
    public class ShippingZone
    {
    }
}
