namespace TormeVex.Scheduling
{
    /// <summary>A scheduling machine group a part is assigned to.</summary>
    public class MachineGroup
    {

        public int GroupID { get; set; }

        public string GroupName { get; set; }
    }
}
