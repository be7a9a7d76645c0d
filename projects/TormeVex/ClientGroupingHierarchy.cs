namespace TormeVex
{
    public class ClientGroupingHierarchy
    {
    }
}
