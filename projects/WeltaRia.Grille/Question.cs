using System;
using System.Collections.Generic;
using TormeVex;

namespace WeltaRia
{
    public class Question
    {
        public Guid QuestionID { get; set; } = Guid.NewGuid();
        public string BackendName { get; set; }
        public string DisplayName { get; set; }
        public QuestionTypes QuestionType { get; set; }
        public bool Visible { get; set; } = true;
        public bool Locked { get; set; }
        public StopTypeEnum StopType { get; set; }
        public AnswerList Answers { get; } = new AnswerList();
        public Answer CurrentAnswer { get; set; }
        public float CurrentFloatValue { get; set; }
        public string CurrentStringValue { get; set; } = "";

        /// <summary>The answers shown to the user, in order.</summary>
        public List<Answer> GetVisibleAnswers()
        {
            return Answers.FindAll(answer => answer.Visible);
        }

        /// <summary>A copy with its own current value; the answers are shared.</summary>
        public Question Clone()
        {
            return (Question)MemberwiseClone();
        }
    }
}
