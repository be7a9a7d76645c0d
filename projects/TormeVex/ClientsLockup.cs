namespace TormeVex
{
    public class ClientsLockup
    {
    }
}
