/*
 * Holds a committed adjustment's values with no logic or checks; unset numbers stay 0 and
 * StartDate stays DateTime.MinValue, so every property must be filled before reversing.
 */
using System;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>What the inventory adjustment scan form keeps of a committed adjustment, to reverse it.</summary>
    public class InventoryAdjustmentUndoData
    {
        public int ItemID { get; set; }
        public int ItemMasterID { get; set; }
        public int BranchID { get; set; }
        public QuantityAdjustType AdjustmentType { get; set; }
        public QuantityAdjustmentDirection Direction { get; set; }
        /// <summary>
        /// A double, so fractional quantities such as 2.5 are kept.
        /// </summary>
        public double AdjustmentQuantity { get; set; }
        public string ReasonName { get; set; }
        public bool ReasonAdjustScrap { get; set; }
        public int AdjustmentReasonID { get; set; }
        public int PurchaseLotID { get; set; }
        public DateTime StartDate { get; set; }
        public UpdateSubLocationInfo UpdateSubLocationInfo { get; set; }
    }
}
