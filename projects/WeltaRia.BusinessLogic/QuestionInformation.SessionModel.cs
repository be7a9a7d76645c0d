namespace WeltaRia.BusinessLogic
{
    public partial class QuestionInformation
    {
        /// <summary>How the question is answered (a comment, a choice, a typed value...).</summary>
        public QuestionTypes QuestionType { get; set; }
        public bool IsLocked { get; set; }
        /// <summary>The wrapped window set the question belongs to, when it belongs to one.</summary>
        public int? WrappingIndex { get; set; }
    }
}
