namespace TormeVex
{
    public class SqlSearchParameters
    {
    }
}
