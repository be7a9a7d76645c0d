namespace TormeVex.Quotation
{
    /// <summary>The line members BrataTec's delayed release (service orders) calls.</summary>
    public partial class clsLineItemMaster
    {
        /// <summary>The hash code of the line this one was copied from.</summary>
        public string OriginalHashCode { get; set; }

        /// <summary>Removes the line items whose quantity is zero or less.</summary>
        public void RemoveZeroQuantityLineItems()
        {
            LineItems.RemoveAll(line => line.Quantity <= 0);
        }
    }
}
