/*
 * Signature for callbacks that take a single search string.
 */
namespace ZALDETIA.InventoryManager
{
    public delegate void FindJournalHandler(string searchText);
}
