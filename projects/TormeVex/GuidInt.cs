namespace TormeVex
{
    public class GuidInt
    {
    }
}
