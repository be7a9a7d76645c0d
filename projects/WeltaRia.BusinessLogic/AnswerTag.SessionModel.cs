namespace WeltaRia.BusinessLogic
{
    public partial class AnswerTag
    {
        /// <summary>The answer the tag offers; null for a tag that offers none.</summary>
        public Answer Answer
        {
            get { return _answer; }
        }
    }
}
