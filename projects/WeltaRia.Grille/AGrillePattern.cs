using System;

namespace WeltaRia
{
    /// <summary>A grille pattern and its questions, which each pane answers on its own copy.</summary>
    public abstract class AGrillePattern
    {
        public Guid ID { get; set; } = Guid.NewGuid();
        public int GPI { get; set; }
        public string DisplayName { get; set; }
        public bool Visible { get; set; } = true;
        public QuestionList Questions { get; } = new QuestionList();

        /// <summary>Sets the pattern up for the window it was picked for.</summary>
        public abstract void Initialize();

        /// <summary>Lays the bars out again from the answers.</summary>
        public abstract void ApplyLayout();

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
