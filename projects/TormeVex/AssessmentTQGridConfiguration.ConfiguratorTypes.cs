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
    }
}
