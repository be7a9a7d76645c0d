namespace TormeVex
{
    public class ClientInstallers
    {
    }
}
