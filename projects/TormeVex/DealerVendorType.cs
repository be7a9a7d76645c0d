namespace TormeVex
{
    public enum DealerVendorType
    {
    }
}
