namespace TormeVex
{
    public class FunctionRemotingMessageLogSearch
    {
    }
}
