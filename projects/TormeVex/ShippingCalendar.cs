namespace TormeVex
{
    public class ShippingCalendar
    {
    }
}
