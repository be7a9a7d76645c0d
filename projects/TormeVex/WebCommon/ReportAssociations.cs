namespace WeltaRia.WebCommon
{
    public class ReportAssociations
    {
    }
}
