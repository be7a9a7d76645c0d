namespace TormeVex
{
    public class FaxQueueSecondary
    {
    }
}
