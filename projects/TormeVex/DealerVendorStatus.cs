namespace TormeVex
{
    public enum DealerVendorStatus
    {
    }
}
