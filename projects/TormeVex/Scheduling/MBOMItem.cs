namespace TormeVex.Scheduling
{
    /// <summary>A manufacturing BOM quantity: the item's ID and its value.</summary>
    public class MBOMItem
    {
        public string MBOMID { get; set; } = string.Empty;

        public double MBOMValue { get; set; }
    }
}
