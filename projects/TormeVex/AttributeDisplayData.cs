namespace TormeVex
{
    public class AttributeDisplayData
    {
    }
}
