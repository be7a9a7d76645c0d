namespace TormeVex
{
    public class HistoryGroup
    {
    }
}
