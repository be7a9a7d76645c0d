namespace WeltaRia.Data
{
    /// <summary>A mapping of one window set to another (in the model, as the PK library's transformation hook takes it; namespace kept).</summary>
    public class TransformationMapping
    {

        public int SourceWSID { get; set; }

        public int TargetBrandID { get; set; }

        public int TargetWSID { get; set; }
    }
}
