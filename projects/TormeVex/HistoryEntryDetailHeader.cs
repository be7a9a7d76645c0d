namespace TormeVex
{
    public class HistoryEntryDetailHeader
    {
    }
}
