namespace TormeVex
{
    public class ClientGroupingChangeUserDetails
    {
    }
}
