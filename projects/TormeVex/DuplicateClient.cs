namespace TormeVex
{
    public class DuplicateClient
    {
    }
}
