using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>
    /// A request made by the inventory request scan form: an internal requisition or an inventory
    /// transfer request (whichever ID is set), with what the server answered for it, kept so the
    /// form can undo it.
    /// </summary>
    public class InventoryRequestStackInfo
    {
        public int InternalRequisitionID { get; set; }
        public int InventoryTransferRequestID { get; set; }
        public string PartCode { get; set; }
        public double Quantity { get; set; }
        /// <summary>The scanned item, to show again when the request is undone.</summary>
        public InventoryItem InventoryItem { get; set; }

        /// <summary>The request as the undo menu lists it.</summary>
        public override string ToString()
        {
            return (InternalRequisitionID > 0 ? "INT" + InternalRequisitionID : "Transfer request #" + InventoryTransferRequestID) + ": " + Quantity + " " + PartCode;
        }
    }
}
