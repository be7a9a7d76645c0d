namespace TormeVex.Scheduling
{
    /// <summary>A workstation (work centre step) of a route or schedule: its daily capacity and the
    /// capacity a work order or schedule uses on it.</summary>
    public class Workstation
    {
        public int ID { get; set; }

        public string Name { get; set; } = string.Empty;

        public string Dept { get; set; }

        /// <summary>The days of lead time the workstation adds.</summary>
        public int LeadTime { get; set; }

        public string Description { get; set; }

        public string Sequence { get; set; }

        public double MaxCapacity { get; set; }

        public double CapacityUsed { get; set; }
        /// <summary>The unit the workstation's capacity is counted in, as shown beside it.</summary>
        public string CapacityLabel { get; set; }

        public int MasterScheduleID { get; set; }
    }
}
