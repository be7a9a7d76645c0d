namespace TormeVex
{
    public class ServiceOrder
    {
    }
}
