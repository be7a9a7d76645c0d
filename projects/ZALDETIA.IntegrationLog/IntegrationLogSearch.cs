namespace ZALDETIA.IntegrationLog
{
    public class IntegrationLogSearch
    {
    }
}
