/*
 * Callback signature an item editor uses to pass the original and edited copies of an item for
 * saving.
 */
using ZALDETIA.InventoryManager;

namespace ZALDETIA.ItemMasterControl
{
    public delegate void SaveItemMasterHandler(AddEditItemMaster sender, InventoryItem original, InventoryItem modified);
}
