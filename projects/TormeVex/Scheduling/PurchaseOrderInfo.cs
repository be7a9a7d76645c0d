using System;

namespace TormeVex.Scheduling
{
    public class PurchaseOrderInfo
    {
        public int PurchaseOrderID { get; set; }
        public string PurchaseOrderNumber { get; set; } = string.Empty;
        public DateTime PurchaseDate { get; set; }
        public PurchasedPartStatusEnum Status { get; set; }
        public string VendorName { get; set; } = string.Empty;
        public int BranchID { get; set; }
        public string BranchName { get; set; } = string.Empty;
        public string BranchAddress1 { get; set; } = string.Empty;
        public string BranchAddress2 { get; set; } = string.Empty;
        public string BranchCity { get; set; } = string.Empty;
        public string BranchState { get; set; } = string.Empty;
        public string BranchZipCode { get; set; } = string.Empty;
        /// <summary>The parts on order, as the receiving forms list them.</summary>
        public System.Collections.Generic.List<PurchasedPartInfo> PurchasedParts { get; set; } = new System.Collections.Generic.List<PurchasedPartInfo>();
    }

    /// <summary>A purchased part of a purchase order as the receiving forms list it: what is ordered, received and being received.</summary>
    public class PurchasedPartInfo
    {
        public int PurchaseOrderID { get; set; }
        public string PurchaseOrderNumber { get; set; } = string.Empty;
        public int PurchasedPartsGroupsID { get; set; }
        public int PartSequenceID { get; set; }
        public string PartSequenceLocation { get; set; } = string.Empty;
        public string PartCode { get; set; } = string.Empty;
        public string ItemMasterCode { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public string VendorPartNumber { get; set; } = string.Empty;
        public string PurchaseUoM { get; set; } = string.Empty;
        public bool IsStock { get; set; }
        public double Quantity { get; set; }
        public double ReceivedQuantity { get; set; }
        public double OldReceivedQuantity { get; set; }
        public double ReceivingQuantity { get; set; }
        public PurchasedPartStatusEnum Status { get; set; }
        public PurchasedPartStatusEnum NewStatus { get; set; }
    }
}
