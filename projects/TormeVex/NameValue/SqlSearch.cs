namespace TormeVex.NameValue
{
    public class SqlSearch
    {
    }
}
