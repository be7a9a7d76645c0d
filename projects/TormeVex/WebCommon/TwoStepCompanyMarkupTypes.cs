namespace WeltaRia.WebCommon
{
    public enum TwoStepCompanyMarkupTypes
    {
        TwoStepDefault,
        NoRestriction,

    }
}
