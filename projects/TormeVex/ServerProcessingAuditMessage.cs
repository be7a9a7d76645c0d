namespace TormeVex
{
    public class ServerProcessingAuditMessage
    {
    }
}
