namespace TormeVex
{
    public class Clients
    {
    }
}
