namespace TormeVex
{
    /// <summary>The manufacturing status of a line item or a quote's lowest one; the server stores
    /// it as its number.</summary>
    public enum ScheduledStatus
    {
        Deleted,

    }
}
