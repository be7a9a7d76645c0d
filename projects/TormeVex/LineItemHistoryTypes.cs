/*
 * Five named history kinds, numbered 0 to 4 in the order they are declared.
 */
namespace TormeVex
{
    public enum LineItemHistoryTypes
    {
        AddModify,
        BasedOnItem,
        LineItem,
        LineItemMaster,
        LineItemSummary,
    }
}
