namespace TormeVex
{
    public class ServerProcessingAuditDetail
    {
    }
}
