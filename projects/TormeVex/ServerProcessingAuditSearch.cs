namespace TormeVex
{
    public class ServerProcessingAuditSearch
    {
    }
}
