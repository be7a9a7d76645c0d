namespace TormeVex
{
    public class ClientOrderIntegrationData
    {
    }
}
