namespace TormeVex
{
    public class ExceptionRemotingMessageLogDisplay
    {
    }
}
