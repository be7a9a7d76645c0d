namespace WeltaRia
{
    /// <summary>A cluster of a stained glass and the part number of its cluster.</summary>
    public class ClusterLayer
    {
        public string Name { get; set; } = "";
        public string PartNumber { get; set; } = "";
    }
}
