namespace TormeVex.Scheduling
{
    /// <summary>A scheduling workstation a report belongs to.</summary>
    public class Workstation
    {

        public float CapacityUsed { get; set; }

        public float MaxCapacity { get; set; }

        public int ID { get; set; }

        public string Dept { get; set; }

        public string Description { get; set; }

        public string Name { get; set; }

        public string Sequence { get; set; }
    }
}
