using System;

namespace WeltaRia
{
    /// <summary>A grille application (grille type) and its questions.</summary>
    public abstract class AGrilleApp
    {
        public Guid ID { get; set; } = Guid.NewGuid();
        public int GAI { get; set; }
        public string DisplayName { get; set; }
        public bool Visible { get; set; } = true;
        public QuestionList Questions { get; } = new QuestionList();

        /// <summary>Sets the application up for the window it was picked for.</summary>
        public abstract void Initialize();

        public void TrackQuestionChange(Question question, float value)
        {
            question.CurrentFloatValue = value;
        }

        public void TrackQuestionChange(Question question, string value)
        {
            question.CurrentStringValue = value;
        }

        public void TrackQuestionChange(Question question, Answer answer)
        {
            question.CurrentAnswer = answer;
        }
    }
}
