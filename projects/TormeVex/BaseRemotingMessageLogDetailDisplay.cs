namespace TormeVex
{
    public class BaseRemotingMessageLogDetailDisplay
    {
    }
}
