using System.Collections.Generic;

namespace WeltaRia
{
    public class Question
    {
        public QuestionTypes QuestionType { get; set; }

        public List<Answer> Answers { get; } = new List<Answer>();

        /// <summary>The answers shown to the user, in order.</summary>
        public List<Answer> GetVisibleAnswers()
        {
            return Answers.FindAll(answer => answer.Visible);
        }
    }
}
