/*
 * Price level a QuoteDiscount applies at; no named values declared.
 */
namespace TormeVex
{
    public enum QuoteDiscountPriceLevel
    {
    }
}
