using System;

namespace WeltaRia.Data
{
    /// <summary>A design-point result: its ratings and the questions and dimensions it was rated for.</summary>
    public class Result
    {
        public Guid ID { get; set; }
        public float DPPositive { get; set; }
        public float DPNegative { get; set; }
        public int ReportID { get; set; }
        public QuestionList WindowQuestions { get; set; }
        public QuestionList WindowsetQuestions { get; set; }
        public DimensionList WindowDimensions { get; set; }
        public DimensionList WindowsetDimensions { get; set; }
    }
}
