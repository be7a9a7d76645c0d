namespace TormeVex
{
    public class TouchTime
    {
    }
}
