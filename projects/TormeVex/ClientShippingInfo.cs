namespace TormeVex
{
    public class ClientShippingInfo
    {
    }
}
