/*
 * Enum numbered 0 to 2 in order; ProductPrice is the default.
 */
namespace WeltaRia.WebCommon
{
    public enum TwoStepCompanyMarkupPriceTypes
    {
        ProductPrice,
        TwoStepCostOnly,
        None,
    }
}
