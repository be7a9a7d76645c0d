namespace WeltaRia.WebCommon
{
    public enum TwoStepCompanyMarkupTypes
    {
    }
}
