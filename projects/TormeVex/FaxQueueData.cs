namespace TormeVex
{
    public class FaxQueueData
    {
    }
}
