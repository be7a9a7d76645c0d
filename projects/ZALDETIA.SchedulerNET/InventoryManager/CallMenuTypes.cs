/*
 * Menu call types; two names share a value, and two values are set explicitly.
 */
namespace ZALDETIA.InventoryManager
{
	public enum CallMenuTypes
	{
        SearchItem,
        CreatePO,
        PurchaseOrderForm,
        InventoryTransfer,
        Container,
        SearchItemRequireLocation,
        FormInventoryCount,
        /// <summary>
        /// SelectFromInventory takes Container's value, 4, so both names compare equal.
        /// </summary>
        SelectFromInventory = Container,
        /// <summary>
        /// Without the explicit 7, ItemMaster would follow SelectFromInventory as 5 and equal
        /// SearchItemRequireLocation.
        /// </summary>
        ItemMaster = 7,
        ItemMasterView = 8
	}
}
