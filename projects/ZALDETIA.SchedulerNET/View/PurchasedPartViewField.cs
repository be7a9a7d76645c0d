namespace ZALDETIA.View
{
    /// <summary>A purchased part field the customer set up (its values stand in the purchased parts' PurchasedPartValue column).</summary>
    public class PurchasedPartViewField
    {
        public int PurchasedPartsViewFieldID { get; set; }
        public string Name { get; set; } = string.Empty;
        public PurchasedPartViewFieldType FieldType { get; set; }
        public string PartCode { get; set; } = string.Empty;
        public ViewPullFrom PullFrom { get; set; }
        public string AssemblyName { get; set; } = string.Empty;
    }
}
