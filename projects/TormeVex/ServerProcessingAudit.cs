namespace TormeVex
{
    public class ServerProcessingAudit
    {
    }
}
