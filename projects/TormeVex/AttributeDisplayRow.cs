namespace TormeVex
{
    public class AttributeDisplayRow
    {
    }
}
