namespace TormeVex
{
    public class ClientShippingCalendarAssociation
    {
    }
}
