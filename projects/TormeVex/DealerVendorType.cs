namespace TormeVex.DealerVendor
{
    /// <summary>A dealer vendor's kind (231's vendor set-up offers each; stored as a byte).</summary>
    public enum DealerVendorType
    {
        Supplier,
    }
}
