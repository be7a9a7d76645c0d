namespace TormeVex
{
    public class HistoryData
    {
    }
}
