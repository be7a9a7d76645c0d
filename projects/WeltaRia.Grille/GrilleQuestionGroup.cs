using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The grille questions of a window.</summary>
    public partial class GrilleQuestionGroup
    {

        public int ID { get; set; }

        public string Name { get; set; }

        public string BackendName { get; set; }

        public ExpandedState CurrentState { get; set; }

        public int GroupOrder { get; set; }

        /// <summary>A copy of the group with copies of its questions (WeltaRia.Data hands each window a copy of the group it cached).</summary>
        public object Clone()
        {
            GrilleQuestionGroup copy = (GrilleQuestionGroup)MemberwiseClone();
            copy.GrilleTypeQuestion = GrilleTypeQuestion?.Clone();
            copy.GrillePatternQuestion = GrillePatternQuestion?.Clone();
            return copy;
        }

        /// <summary>The group's two questions, made with it: WeltaRia.Data fills them on a new group.</summary>
        public GrilleQuestion GrilleTypeQuestion { get; set; } = new GrilleQuestion();

        public GrilleQuestion GrillePatternQuestion { get; set; } = new GrilleQuestion();

        /// <summary>The group's questions: its grille type and grille pattern questions.</summary>
        public List<GrilleQuestion> GrilleQuestions
        {
            get
            {
                List<GrilleQuestion> questions = new List<GrilleQuestion>();
                if (GrilleTypeQuestion != null) questions.Add(GrilleTypeQuestion);
                if (GrillePatternQuestion != null) questions.Add(GrillePatternQuestion);
                return questions;
            }
        }

        public void HideAllQuestions()
        {
            foreach (GrilleQuestion question in GrilleQuestions)
                question.Visible = false;
        }

        public bool HasVisibleQuestions
        {
            get { return GrilleQuestions.Exists(q => q.Visible); }
        }
    }
}
