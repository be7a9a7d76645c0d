/*
 * Kinds of item-level discount total; LineItem, the only one, is 0.
 */
namespace TormeVex
{
    public enum QuoteDiscountItemLevelTotalTypes
    {
        LineItem,
    }
}
