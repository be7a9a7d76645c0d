using System;
using System.Collections.Generic;

namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// An item's stock at one location (branch): its quantities on hand, on order, allocated,
    /// committed, in WIP, received and scrapped; available is on hand less allocated. Also the
    /// location's replenishment settings (reorder point, request trigger and method, kanban limits,
    /// service level) and the vendor lead times at the location.
    /// </summary>
    public class ItemLocation
    {
        public ItemLocation()
        {
        }

        public ItemLocation(bool UseFENMEROSchema)
        {
        }

        public int ItemMasterID { get; set; }
        public int BranchID { get; set; }
        public string Branch { get; set; } = string.Empty;
        public string BranchDisplay { get; set; } = string.Empty;
        public string ParentBranch { get; set; } = string.Empty;
        public string BinLocation { get; set; } = string.Empty;
        public bool DefaultLocation { get; set; }
        public bool IsActive { get; set; } = true;
        public int DefaultVendorID { get; set; }
        public string GLAccountNumber { get; set; } = string.Empty;

        #region Quantities
        public double QuantityOnHand { get; set; }
        public double QuantityOnOrdered { get; set; }
        public double QuantityAllocated { get; set; }
        public double CommittedQuantity { get; set; }
        public double WIPQuantity { get; set; }
        public double ReceivedQuantity { get; set; }
        public double ScrapQuantity { get; set; }

        /// <summary>What can still be promised (on hand less allocated, as the server keeps it).</summary>
        public double AvailableQuantity { get; set; }

        public string QuantityOnHandDisplayString()
        {
            return QuantityOnHand.ToString("0.####");
        }

        public string WIPQuantityDisplayString()
        {
            return WIPQuantity.ToString("0.####");
        }

        public string ScrapQuantityDisplayString()
        {
            return ScrapQuantity.ToString("0.####");
        }
        #endregion

        #region Replenishment
        public double ReorderPoint { get; set; }
        public int ReorderPointUnitID { get; set; }
        public double ReplenishAmount { get; set; }
        public double MinimumReorderQuantity { get; set; }
        public double FixedReorderQuantity { get; set; }
        public double UsagePerWeek { get; set; }
        public double ServiceLevel { get; set; }
        public double KanBanMinQuantity { get; set; }
        public double KanBanMaxQuantity { get; set; }
        public InventoryRequestTrigger RequestTrigger { get; set; }
        public InventoryRequestMethods InventoryRequestMethod { get; set; }
        public int RequestSourceLocationID { get; set; }
        public int? RequestSourceSubLocationID { get; set; }
        public int? RequestTargetSubLocationID { get; set; }
        public bool AutoReleaseIR { get; set; }
        public bool SkipInventoryAllocationOnTransfer { get; set; }

        /// <summary>Lead time in days by vendor ID.</summary>
        public Dictionary<int, int> VendorPartLeadTimes { get; set; } = new Dictionary<int, int>();
        #endregion

        /// <summary>Orders locations by branch name (ignoring case).</summary>
        public class clsSortByBranch : IComparer<ItemLocation>
        {
            public int Compare(ItemLocation x, ItemLocation y)
            {
                return string.Compare(x.Branch, y.Branch, StringComparison.CurrentCultureIgnoreCase);
            }
        }

        /// <summary>A copy of the location and its settings with its quantities.</summary>
        public object CloneWithQuantities()
        {
            ItemLocation clone = (ItemLocation)MemberwiseClone();
            clone.VendorPartLeadTimes = new Dictionary<int, int>(VendorPartLeadTimes);
            return clone;
        }

        /// <summary>A copy of the location and its settings with every quantity at zero.</summary>
        public object CloneWithOutQuantities()
        {
            ItemLocation clone = (ItemLocation)CloneWithQuantities();
            clone.QuantityOnHand = 0;
            clone.QuantityOnOrdered = 0;
            clone.QuantityAllocated = 0;
            clone.CommittedQuantity = 0;
            clone.WIPQuantity = 0;
            clone.ReceivedQuantity = 0;
            clone.ScrapQuantity = 0;
            return clone;
        }
    }
}
