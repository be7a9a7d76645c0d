/*
 * Signature for callbacks that add a purchased part, taking a vendor name, a location name, a
 * stock flag, a vendor id and a list of POVendor entries.
 */
using System.Collections.Generic;
using TormeVex.Purchasing;

namespace ZALDETIA.InventoryManager
{
	public delegate void AddPurchasedPartHandler(string Vendor, 
                                                string Location, 
                                                bool isStock, 
                                                int vendorId, 
                                                List<POVendor> availableVendors);
}
