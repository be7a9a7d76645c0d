namespace TormeVex
{
    public class ManagedAccessory
    {
    }
}
