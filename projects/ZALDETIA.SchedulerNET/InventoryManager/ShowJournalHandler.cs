/*
 * Signature for callbacks that receive the sender and an ItemLocation.
 */
namespace ZALDETIA.InventoryManager
{
    public delegate void ShowJournalHandler(object sender, ItemLocation itemLoc);
}
