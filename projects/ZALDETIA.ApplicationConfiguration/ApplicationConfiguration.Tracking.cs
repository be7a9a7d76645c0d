namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>Written from its caller (the scheduler's tracking window hands it to the sales order view): the
    /// tracking settings.</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>Whether a sales order shows one status summed over its line items.</summary>
        public bool ShowAggregateQuoteStatuses { get; private set; }
    }
}
