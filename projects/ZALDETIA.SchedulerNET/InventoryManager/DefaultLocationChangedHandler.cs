/*
 * Two callback signatures: one receives the sender and an ItemLocation, the other a count and a
 * name.
 */
namespace ZALDETIA.InventoryManager
{
    public delegate void DefaultLocationChangedHandler(object sender, ItemLocation itemLoc);
    /// <summary>
    /// Receives an int count and a location name as a string.
    /// </summary>
    public delegate void SelectedDefaultLocationHandler(int sumOfLocationWithDefaultLocation, string currenlyDefaultLocationName);
}
