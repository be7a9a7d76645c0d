namespace TormeVex.Scheduling
{
    /// <summary>A scheduling machine group a part is assigned to.</summary>
    public class MachineGroup
    {
    }
}
