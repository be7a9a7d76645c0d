namespace TormeVex
{
    public class ClientGroupingForAdmin
    {
    }
}
