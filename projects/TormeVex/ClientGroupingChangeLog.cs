namespace TormeVex
{
    public class ClientGroupingChangeLog
    {
    }
}
