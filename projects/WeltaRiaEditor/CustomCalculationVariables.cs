/*
 * Calculation variables numbered in list order, where None is 2 and NotSet is 3, two distinct
 * values.
 */
namespace WeltaRiaEditor
{
    public enum CustomCalculationVariables
    {
        Area,
        Diagonal,
        None,
        NotSet,
        OtherPricingVariable,
        PerimeterLineal,
        PerimeterRadius,
        UnitedInch,
        UnitedInchRadius
    }
}
