namespace TormeVex
{
    public partial class AssessmentTQGridConfiguration
    {
        public AssessmentTQGridConfiguration()
        {
        }

        /// <summary>The grid of that brand's assessment products.</summary>
        public AssessmentTQGridConfiguration(int BrandID)
        {
            this.BrandID = BrandID;
        }

        public int BrandID { get; set; }

        /// <summary>The products the grid offers, in the order they were added.</summary>
        public System.Collections.Generic.List<WeltaRia.Data.AssessmentTQProduct> Products { get; } = new System.Collections.Generic.List<WeltaRia.Data.AssessmentTQProduct>();
    }
}
