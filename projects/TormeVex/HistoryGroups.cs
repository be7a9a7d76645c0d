namespace TormeVex
{
    public class HistoryGroups
    {
    }
}
