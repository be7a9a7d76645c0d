using System;
using System.Collections.Generic;
using TormeVex.Purchasing;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its callers (FormPurchaseOrderSearch and FormPrintFaxPurchaseOrders).
    /// One row of a purchase order search: the search returns a row per purchase order and sales order pair,
    /// which the screens fold into one row per order. Text is never null, a missing date is DateTime.MinValue.
    /// </summary>
    public class POLimitedInfo
    {
        private decimal? m_dShippingCost;

        public int ID { get; set; }
        public string PONumber { get; set; } = string.Empty;
        public string SONumber { get; set; } = string.Empty;
        public int VendorID { get; set; }
        public string Vendor { get; set; } = string.Empty;
        public string VendorInvoiceNumber { get; set; } = string.Empty;
        public string VendorShipment { get; set; } = string.Empty;
        /// <summary>The receiving location.</summary>
        public string Branch { get; set; } = string.Empty;
        public string ReceivingBranch { get; set; } = string.Empty;
        public string ShippingBranch { get; set; } = string.Empty;
        public string ManufacturingBranch { get; set; } = string.Empty;
        public string ShippingMethod { get; set; } = string.Empty;
        public string FOBName { get; set; } = string.Empty;
        public DateTime ExpectedDate { get; set; }
        public DateTime PurchaseDate { get; set; }
        public DateTime HoldDate { get; set; }
        public PurchaseOrderStatus Status { get; set; }
        public PurchaseOrderType Type { get; set; }
        public POFaxEmailMethods POMethod { get; set; }
        public string ClientName { get; set; } = string.Empty;
        public string ClientNumber { get; set; } = string.Empty;
        public string ViewComment { get; set; } = string.Empty;
        public string POComment { get; set; } = string.Empty;
        /// <summary>Null when the order's sent flag was never set.</summary>
        public bool? IsSent { get; set; }
        public bool IsStock { get; set; }
        public bool AwaitingAcceptance { get; set; }
        public bool Confirmed { get; set; }

        public decimal ShippingCost
        {
            get { return m_dShippingCost ?? 0; }
            set { m_dShippingCost = value; }
        }

        /// <summary>Whether the order has no shipping cost (the grid leaves the cell blank).</summary>
        public bool ShippingCostIsNull
        {
            get { return !m_dShippingCost.HasValue; }
        }
    }

    /// <summary>Written from its callers. The rows of a purchase order search.</summary>
    public class POLimitedInfoList : List<POLimitedInfo>
    {
    }

    /// <summary>Written from its callers. The outstanding filter of the purchase order search.</summary>
    public enum OutstandingType
    {
        All,
        IsOutstanding,
        NonOutstanding
    }

    /// <summary>
    /// Written from its callers (the purchase order search and print/fax list). The criteria of
    /// BaseDataAccess.SearchForPONumber: empty text, zero, DateTime.MinValue and null mean "not filtered"; the
    /// branch filters are the checked branches' IDs, separated by commas.
    /// </summary>
    public class POSearchData
    {
        public string PONumber { get; set; } = string.Empty;
        public string SONumber { get; set; } = string.Empty;
        public string WONumber { get; set; } = string.Empty;
        public string PartNumber { get; set; } = string.Empty;
        public string Comment { get; set; } = string.Empty;
        public string POComment { get; set; } = string.Empty;
        public string VendorInvoiceNumber { get; set; } = string.Empty;
        public string VendorShipment { get; set; } = string.Empty;
        public string ClientName { get; set; } = string.Empty;
        public string ClientNumber { get; set; } = string.Empty;
        public PurchaseOrderStatus? SearchStatus { get; set; }
        public PurchaseOrderType PurchaseOrderType { get; set; }
        public int BranchID { get; set; }
        public int VendorID { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public DateTime ExpectedStartDate { get; set; }
        public DateTime ExpectedEndDate { get; set; }
        public DateTime HoldStartDate { get; set; }
        public DateTime HoldEndDate { get; set; }
        public OutstandingType IsOutstanding { get; set; }
        public string ParentBranchID { get; set; } = string.Empty;
        public string ShippingBranches { get; set; } = string.Empty;
        public string ManufacturingBranches { get; set; } = string.Empty;
        public bool? AwaitingAcceptance { get; set; }
        public bool? Confirmed { get; set; }
        public bool? IsSent { get; set; }
        public POFaxEmailMethods? POMethod { get; set; }
        /// <summary>Leaves out orders whose vendor has no PO method.</summary>
        public bool ExcludeNonePOMethod { get; set; }
        /// <summary>Leaves out cancelled orders.</summary>
        public bool FilterCancelled { get; set; }
    }
}
