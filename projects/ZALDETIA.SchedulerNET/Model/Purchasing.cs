using System;
using System.Collections.Generic;

namespace TormeVex.Purchasing
{
    /// <summary>Which way a purchase order line moves in its list.</summary>
    public enum DirectionToMove
    {
        UP_IN_LIST,
        DOWN_IN_LIST,
        UP = UP_IN_LIST,
        DOWN = DOWN_IN_LIST
    }

    /// <summary>What a vendor discount filter matches: an item, a range of values, or a quantity.</summary>
    public enum VendorDiscountFilterType : byte
    {
        Item,
        Range,
        Quantity,
        PPG
    }

    /// <summary>
    /// What the scheduler's screens hand on when they ask for a purchase order to be shown: an
    /// existing order (its ID, not 0), or the parts and inventory items of a new one.
    /// </summary>
    public class DisplayPurchaseOrderEventInfo
    {
        public DisplayPurchaseOrderEventInfo(int PurchaseOrderID, bool IsStock, bool IsInternalRequisition, string Vendor, string Location,
            List<PurchasedPartsGroup> PurchasedPartsGroups, System.Collections.ArrayList InventoryItems)
        {
            this.PurchaseOrderID = PurchaseOrderID;
            this.IsStock = IsStock;
            this.IsInternalRequisition = IsInternalRequisition;
            this.Vendor = Vendor;
            this.Location = Location;
            this.PurchasedPartsGroups = PurchasedPartsGroups;
            this.InventoryItems = InventoryItems;
        }

        public int PurchaseOrderID { get; private set; }
        public bool IsStock { get; private set; }
        public bool IsInternalRequisition { get; private set; }
        public string Vendor { get; private set; }
        public string Location { get; private set; }
        public List<PurchasedPartsGroup> PurchasedPartsGroups { get; private set; }
        public System.Collections.ArrayList InventoryItems { get; private set; }
    }
}

namespace ZALDETIA.SchedulerNET
{


    /// <summary>The purchasing screen, as the purchasing report and controls see it.</summary>
    public interface IPurchasing
    {
    }
}
