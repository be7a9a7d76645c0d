namespace WeltaRiaEditor
{
    /// <summary>A bill-of-materials record a simple rule targets (its list finds it by ID).</summary>
    public class BOMRoutingCode
    {
        public int ID { get; set; }
        public string Name { get; set; }
    }
}
