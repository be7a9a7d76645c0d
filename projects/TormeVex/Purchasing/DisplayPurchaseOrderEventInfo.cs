using System.Collections;
using System.Collections.Generic;

namespace TormeVex.Purchasing
{
    /// <summary>Written from its callers (ZALDETIA.SchedulerNET's purchase order search and inventory warning, ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's schedule and capacity
    /// screens, ZALDETIA.SchedulerNET's inventory, ZALDETIA.SchedulerNET's item master). The order a screen asks to show, as ZALDETIA.SchedulerNET's
    /// FormEditPurchaseOrder.Initialize takes it: an existing order's ID (0: a new one), its kind, the vendor and branch
    /// chosen, and a new order's lines and the inventory items they were made from.</summary>
    public class DisplayPurchaseOrderEventInfo
    {
        public DisplayPurchaseOrderEventInfo(int PurchaseOrderID, bool IsStock, bool IsInternalRequisition, string SelectedVendor,
            string SelectedLocation, List<PurchasedPartsGroup> PurchasedPartsGroups, ArrayList InventoryItems)
        {
            this.PurchaseOrderID = PurchaseOrderID;
            this.IsStock = IsStock;
            this.IsInternalRequisition = IsInternalRequisition;
            this.SelectedVendor = SelectedVendor;
            this.SelectedLocation = SelectedLocation;
            this.PurchasedPartsGroups = PurchasedPartsGroups;
            this.InventoryItems = InventoryItems;
        }

        public int PurchaseOrderID { get; }
        public bool IsStock { get; }
        public bool IsInternalRequisition { get; }
        public string SelectedVendor { get; }
        public string SelectedLocation { get; }
        public List<PurchasedPartsGroup> PurchasedPartsGroups { get; }
        public ArrayList InventoryItems { get; }
    }
}
