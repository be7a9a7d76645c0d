/*
 * Defines which side of a transfer a sub-location belongs to: source or target.
 */
namespace ZALDETIA.InventoryManager {
    public enum SubLocationContext {
        Source,
        Target
    }
}
