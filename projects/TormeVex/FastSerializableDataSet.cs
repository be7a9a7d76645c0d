namespace TormeVex
{
    public class FastSerializableDataSet
    {
    }
}
