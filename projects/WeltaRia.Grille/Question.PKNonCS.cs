namespace WeltaRia
{
    public partial class Question
    {
        /// <summary>
        /// Makes answerName the question's default and answers the question with it; where the
        /// settings apply "unanswered" instead of default answers, only the default is recorded.
        /// </summary>
        public void SetDefaultAndCurrentAnswer(string answerName, bool applyUnansweredInsteadOfDefaultAnswer = false)
        {
            DefaultAnswer = answerName;
            if (!applyUnansweredInsteadOfDefaultAnswer)
                SetDefaultAnswer();
        }
    }
}
