namespace TormeVex.Scheduling
{
    /// <summary>A named group of machines that a schedule's output can go to; a part is assigned to one.</summary>
    public class MachineGroup
    {
        public int GroupID { get; set; }

        public string GroupName { get; set; } = string.Empty;
    }
}
