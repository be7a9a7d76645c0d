namespace WeltaRia.WebCommon
{
    public class TwoStepCompanyDiscount
    {
    }
}
