/*
 * Six field-type choices, with implicit values from Add = 0 to Subtract = 5.
 */
namespace ZALDETIA.InventoryManager
{
    public enum OriginalFieldType
    {
        Add,
        Divide,
        Lookup,
        Multiply,
        Static,
        Subtract
    }
}
