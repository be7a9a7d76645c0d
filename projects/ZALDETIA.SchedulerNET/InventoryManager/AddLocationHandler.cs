/*
 * Signature for callbacks that receive a single ItemLocation to be added.
 */
namespace ZALDETIA.InventoryManager
{
	public delegate void AddLocationHandler(ItemLocation itemLoc);
}
