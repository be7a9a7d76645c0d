namespace TormeVex
{
    public class ClientSearchOptions
    {
    }
}
