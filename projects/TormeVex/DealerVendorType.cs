namespace TormeVex
{
    public enum DealerVendorType
    {
        Supplier = 1,
        Dealer = 2
    }
}
