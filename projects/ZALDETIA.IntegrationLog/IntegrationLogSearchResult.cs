namespace ZALDETIA.IntegrationLog
{
    public class IntegrationLogSearchResult
    {
    }
}
