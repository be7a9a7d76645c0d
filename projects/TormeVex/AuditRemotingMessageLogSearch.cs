namespace TormeVex
{
    public class AuditRemotingMessageLogSearch
    {
    }
}
