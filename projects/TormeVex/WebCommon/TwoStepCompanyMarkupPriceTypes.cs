namespace WeltaRia.WebCommon
{
    public enum TwoStepCompanyMarkupPriceTypes
    {
        TwoStepCostOnly,

    }
}
