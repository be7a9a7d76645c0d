namespace TormeVex
{
    /// <summary>
    /// Whether a quote line may be used, or why it must be removed. Stored as a tinyint with the
    /// line item master.
    /// </summary>
    public enum UseablePermissions
    {
        Useable = 0,
        /// <summary>Removed by product group filtering.</summary>
        e_ProductGroupFilter,
        /// <summary>Removed for invalid pricing information.</summary>
        e_FilterByPricingInformationOnPK,
        /// <summary>Removed by product group start/stop date filtering.</summary>
        e_ProductGroupFilterStartStop,
    }
}
