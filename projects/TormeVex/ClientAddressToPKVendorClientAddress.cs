namespace TormeVex
{
    public class ClientAddressToPKVendorClientAddress
    {
    }
}
