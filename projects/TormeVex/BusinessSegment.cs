namespace TormeVex
{
    public class BusinessSegment
    {
    }
}
