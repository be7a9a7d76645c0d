using System.Collections.Generic;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// What predicting an answer's effect is worked out from: the line's price now, the question
    /// answered with its section and the answer chosen, a snapshot of the group on a cloned data
    /// access, and which differences (price, Q&amp;A, drawing, sizes) to predict.
    /// </summary>
    public partial class AnswerPredictionParameters
    {
        public CustomerPricingOutput CurrentAnswerPricing { get; set; }
        public List<AnswerTag> AnswerList { get; set; }
        public QuestionInformation Question { get; set; }
        public QuestionSectionInformation QuestionSection { get; set; }
        public DimensionList TipToTipDimensions { get; set; }
        public WindowGroupCloneSnapshot WindowGroupSnapShot { get; set; }
        public IAppDataAccess DataAccess { get; set; }
        public bool DoCustomerPricingDifferences { get; set; }
        public bool DoQADifferences { get; set; }
        public AnswerTag AnswerTag { get; set; }
        public bool DoDrawingPreview { get; set; }
        public bool DoMinMaxPreview { get; set; }
    }
}
