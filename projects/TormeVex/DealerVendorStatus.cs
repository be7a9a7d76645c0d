namespace TormeVex.DealerVendor
{
    /// <summary>A dealer vendor's status (231's vendor set-up offers each; stored as a byte).</summary>
    public enum DealerVendorStatus
    {
        Active,
    }
}
