/*
 * Value type of a QuoteDiscount; the enum declares no named values.
 */
namespace TormeVex
{
    public enum QuoteDiscountValueType
    {
    }
}
