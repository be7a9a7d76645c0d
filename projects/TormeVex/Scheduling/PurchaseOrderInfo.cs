using System;
using System.Collections.Generic;

namespace TormeVex.Scheduling
{
    /// <summary>A purchase order as the receiving scan shows it: its status, vendor, receiving branch and parts.</summary>
    public class PurchaseOrderInfo
    {
        public string PurchaseOrderID { get; set; } = string.Empty;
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
        /// <summary>The order's parts; null when they were not loaded.</summary>
        public List<PurchasedPartInfo> PurchasedParts { get; set; }
    }
}
