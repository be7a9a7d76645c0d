namespace TormeVex.Scheduling
{
    /// <summary>A scheduling workstation a report belongs to.</summary>
    public class Workstation
    {
    }
}
