namespace TormeVex
{
    public class TokenRemotingMessageLogDisplay
    {
    }
}
