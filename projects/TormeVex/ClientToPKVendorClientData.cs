namespace TormeVex
{
    public class ClientToPKVendorClientData
    {
    }
}
