namespace TormeVex.DealerVendor
{
    /// <summary>A dealer vendor's status (the vendor control's set-up offers each; stored as a byte).</summary>
    public enum DealerVendorStatus
    {
        Active,
    }
}
