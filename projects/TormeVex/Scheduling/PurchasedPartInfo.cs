namespace TormeVex.Scheduling
{
    /// <summary>A part of a purchase order as the receiving scan lists it (no given file holds it).</summary>
    public class PurchasedPartInfo
    {
        public int PurchasedPartsGroupsID { get; set; }
        public string PurchaseOrderID { get; set; } = string.Empty;
        public string PurchaseOrderNumber { get; set; } = string.Empty;
        public int PartSequenceID { get; set; }
        public bool IsStock { get; set; }
        public string ItemMasterCode { get; set; } = string.Empty;
        public string PartCode { get; set; } = string.Empty;
        public string VendorPartNumber { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public string PartSequenceLocation { get; set; } = string.Empty;
        public string PurchaseUoM { get; set; } = string.Empty;
        public double Quantity { get; set; }
        public double ReceivedQuantity { get; set; }
        /// <summary>Received quantity before the current edit; -1 while none is pending.</summary>
        public double OldReceivedQuantity { get; set; }
        public double ReceivingQuantity { get; set; }
        public PurchasedPartStatusEnum Status { get; set; }
        public PurchasedPartStatusEnum NewStatus { get; set; }
    }
}
