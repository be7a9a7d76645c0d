namespace TormeVex
{
    public class ClientNote
    {
    }
}
