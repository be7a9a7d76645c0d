namespace TormeVex
{
    public class BaseRemotingMessageLogSearch
    {
    }
}
