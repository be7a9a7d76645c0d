namespace TormeVex
{
    public class FunctionRemotingMessageLogDisplay
    {
    }
}
