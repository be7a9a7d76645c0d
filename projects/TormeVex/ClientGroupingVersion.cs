namespace TormeVex
{
    public class ClientGroupingVersion
    {
    }
}
