namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Stored as a byte. It decides which cost parts overhead is added to. Manual leaves only the
    /// manual costs in the total, so reordering the members would change how stored costing is
    /// calculated.
    /// </summary>
    public enum OverheadMethod : byte
    {
        /// <summary>
        /// Overhead costs will only be applied to the labor when calculating the total cost
        /// </summary>
        LaborOnly,
        /// <summary>
        /// Overhead costs will only be applied to the materials when calculating the total cost
        /// </summary>
        MaterialOnly,
        /// <summary>
        /// Overhead costs will apply to both the labor and the materials when calculating the
        /// total cost
        /// </summary>
        Both,
        /// <summary>
        /// Overhead costs will not be calculated, only the manual costs will be included in 
        /// the total costs
        /// </summary>
        Manual
    }
}
