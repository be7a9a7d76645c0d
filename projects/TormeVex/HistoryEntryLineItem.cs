namespace TormeVex
{
    public class HistoryEntryLineItem
    {
    }
}
