namespace ZALDETIA.SchedulerNET
{
    /// <summary>An item's quantity in one sub-location of a location.</summary>
    public class SubLocationForItem
    {
        public int? ID { get; set; }
        public int LocationID { get; set; }
        public string Code { get; set; } = string.Empty;
        public string Name { get; set; } = string.Empty;
        public double Quantity { get; set; }
        public bool SubLocationIsDeleted { get; set; }
        // The item label lists these.
        public int BackflushOrder { get; set; }
        public int BackflushPriority { get; set; }
        public bool IsDeleted { get; set; }
    }
}
