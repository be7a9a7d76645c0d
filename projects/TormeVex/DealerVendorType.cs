namespace TormeVex.DealerVendor
{
    /// <summary>A dealer vendor's kind (the vendor control's set-up offers each; stored as a byte).</summary>
    public enum DealerVendorType
    {
        Supplier,
    }
}
