namespace ZALDETIA.StockUnitManagement
{
    /// <summary>
    /// The kinds of pricing differences that can be reported.
    /// </summary>
    public enum PricingErrorTypes
    {
        /// <summary>
        /// The numeric values are explicit, so existing entries should keep their numbers.
        /// </summary>
        NotSpecified = 0,
        DifferentTotal = 1,
        DifferentModValue = 2,
        RemovedMod = 3,
        AddedMod = 4,
    }
}
