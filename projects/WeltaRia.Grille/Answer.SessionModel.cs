namespace WeltaRia
{
    public partial class Answer
    {
        /// <summary>Whether this is the answer the question names as its default (by back-end name, as the question sets its default).</summary>
        public bool IsDefaultAnswer(string defaultAnswer, QuestionTypes questionType)
        {
            return !string.IsNullOrEmpty(defaultAnswer) && BackendName == defaultAnswer;
        }
    }
}
