namespace TormeVex.Purchasing
{
    /// <summary>Written from its callers (ZALDETIA.SchedulerNET's editor moves a line up or down).</summary>
    public enum DirectionToMove
    {
        UP,
        DOWN
    }
}
