namespace TormeVex.Quotation
{
    public partial class TouchQuoteLineItemMasterInformation
    {
        /// <summary>A copy of the line's touch quote data (a copied assessment line's); its lists are its own.</summary>
        public TouchQuoteLineItemMasterInformation Clone()
        {
            TouchQuoteLineItemMasterInformation copy = (TouchQuoteLineItemMasterInformation)MemberwiseClone();
            copy.AssessmentMismatches = new AssessmentMismatchQuestionList();
            copy.AssessmentMismatches.AddRange(AssessmentMismatches);
            if (TakeoffData != null)
            {
                copy.TakeoffData = new TouchQuoteLineItemMasterTakeoffDataList();
                copy.TakeoffData.AddRange(TakeoffData);
            }
            return copy;
        }
    }
}
