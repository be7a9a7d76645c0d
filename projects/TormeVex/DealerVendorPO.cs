namespace TormeVex
{
    public class DealerVendorPO
    {
    }
}
