/*
 * Carries the data for AfterInventoryAdjustmentCommitScan once an adjustment is committed: the
 * item location, data access, the quantity with its type and direction, the reason and scrap flag,
 * lot, start date, sub-location info and sales order number.
 */
using System;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET
{
    public class AfterInventoryAdjustmentCommitScanParams
    {
        public ItemLocation ItemLocation { get; set; }
        public BaseDataAccess BDA { get; set; }
        public double AdjustmentQuantity { get; set; }
        public QuantityAdjustType AdjustType { get; set; }
        public QuantityAdjustmentDirection Direction { get; set; }
        public string ReasonName { get; set; }
        public bool ReasonAdjustScrap { get; set; }
        public int PurchaseLotID { get; set; }
        public DateTime StartDate { get; set; }
        public int AdjustmentReasonID { get; set; }
        public UpdateSubLocationInfo UpdateSubLocationInfo { get; set; }
        public string SalesOrderNumber { get; set; }
    }
}
