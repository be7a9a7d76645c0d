/*
 * Chooses no adjustment, or a markup or discount either by percent or by amount.
 */
namespace WeltaRiaEditor.ManufacturerBrands
{
    public enum ManufacturerBrandDiscountMarkupType
    {
        None = 0
        ,MarkupPercent = 1
        ,DiscountPercent = 2
        ,MarkupAmount = 3
        ,DiscountAmount = 4
    }
}
