/*
 * LineItemStatusChanged is its only value, 0, which is also the default.
 */
namespace TormeVex
{
    public enum InventoryTransactionSources
    {
        LineItemStatusChanged,
    }
}
