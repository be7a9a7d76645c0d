namespace TormeVex
{
    public class RapidResponseReason
    {
    }
}
