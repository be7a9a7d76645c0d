namespace ZALDETIA.IntegrationLog
{
    public class IntegrationLogSource
    {
    }
}
