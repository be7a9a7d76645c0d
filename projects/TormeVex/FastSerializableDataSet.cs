/*
 * A DataSet subclass that adds no members of its own.
 */
namespace TormeVex
{
    public class FastSerializableDataSet : System.Data.DataSet
    {
    }
}
