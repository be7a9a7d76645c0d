namespace TormeVex.Purchasing
{
    /// <summary>Written from its callers (ZALDETIA.SchedulerNET's editor moves a line up or down); in no part.</summary>
    public enum DirectionToMove
    {
        UP,
        DOWN
    }
}
