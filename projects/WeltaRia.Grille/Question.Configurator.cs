namespace WeltaRia
{
    public partial class Question
    {
        /// <summary>Whether a series change carries the question's answer over to the new unit.</summary>
        public bool SyncOnSeriesChange { get; set; }

        /// <summary>A multiple-choice question (the session's Multichoice type).</summary>
        public bool IsMultiChoice()
        {
            return QuestionType == QuestionTypes.Multichoice;
        }
    }
}
