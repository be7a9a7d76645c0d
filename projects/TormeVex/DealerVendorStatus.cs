namespace TormeVex
{
    public enum DealerVendorStatus
    {
        Active = 1,
        Inactive = 2
    }
}
