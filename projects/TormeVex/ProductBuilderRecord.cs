namespace TormeVex
{
    public class ProductBuilderRecord
    {
    }
}
