namespace WeltaRia.Data
{
    /// <summary>A window set a stacking inclusion allows.</summary>
    public class StackingInclusionFilter
    {

        public MullingSides Side { get; set; }

        public bool UseStandardInclusionsTable { get; set; }

        public int ExistingWSID { get; set; }
    }
}
