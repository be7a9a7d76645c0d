/*
 * Defines the save callback an AddEditVendor raises; SetupVendor saves the vendor, then any dealer
 * link.
 */
using TormeVex.DealerVendor;
using TormeVex.Inventory;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.VendorControl
{
    /// <summary>
    /// A null dealerVendor skips the dealer association update.
    /// </summary>
    public delegate void SaveVendorHandler(AddEditVendor sender, Vendor modified, DealerVendorDefinition dealerVendor, DealerVendorAction action);
}
