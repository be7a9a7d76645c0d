namespace TormeVex
{
    public class GuidName
    {
    }
}
