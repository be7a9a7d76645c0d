namespace TormeVex.Quotation
{
    public partial class TouchQuoteLineItemMasterInformation
    {
        /// <summary>Drops the assessment's unit configuration (a copy outside the assessment view keeps none).</summary>
        public void RemoveAssessmentUnitConfiguration()
        {
            AssessmentUnitConfiguration = null;
            AssessmentStackedUnitConfiguration = null;
        }
    }
}
