/*
 * Enum numbered 0 to 2 in order; Unknown is the default.
 */
namespace WeltaRia.WebCommon
{
    public enum TwoStepCompanyMarkupTypes
    {
        Unknown,
        TwoStepDefault,
        NoRestriction,

    }
}
