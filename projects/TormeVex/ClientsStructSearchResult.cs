namespace TormeVex
{
    public class ClientsStructSearchResult
    {
    }
}
