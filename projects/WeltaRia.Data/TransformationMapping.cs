namespace WeltaRia.Data
{
    /// <summary>A mapping of one window set to another.</summary>
    public class TransformationMapping
    {

        public int SourceWSID { get; set; }

        public int TargetBrandID { get; set; }

        public int TargetWSID { get; set; }
    }
}
