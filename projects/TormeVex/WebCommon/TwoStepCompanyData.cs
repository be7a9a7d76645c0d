namespace WeltaRia.WebCommon
{
    public class TwoStepCompanyData
    {
    }
}
