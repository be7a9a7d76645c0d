namespace TormeVex
{
    public class AuditRemotingMessageLogDisplay
    {
    }
}
