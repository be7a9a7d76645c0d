namespace TormeVex
{
    public enum ABTestGroupReason
    {
    }
}
