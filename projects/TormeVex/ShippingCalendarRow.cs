namespace TormeVex
{
    public class ShippingCalendarRow
    {
    }
}
