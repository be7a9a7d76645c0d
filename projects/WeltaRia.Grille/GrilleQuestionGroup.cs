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

        public object Clone()
        {
            return MemberwiseClone();
        }

        public GrilleQuestion GrilleTypeQuestion { get; set; }

        public GrilleQuestion GrillePatternQuestion { get; set; }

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
