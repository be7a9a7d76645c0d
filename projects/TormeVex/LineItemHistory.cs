namespace TormeVex
{
    public class LineItemHistory
    {
    }
}
