namespace TormeVex.Quotation
{
    /// <summary>The dealer vendor a line item master is bought from; VendorID 0 when none.</summary>
    public partial class LineItemMasterDealerVendor
    {
        public int VendorID { get; set; }
    }
}
