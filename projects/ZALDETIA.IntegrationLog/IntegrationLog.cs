namespace ZALDETIA.IntegrationLog
{
    public class IntegrationLog
    {
    }
}
