using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The question being answered, kept so that its limitations and conflicts can be found again after the questions refresh.</summary>
    public class QuestionInformationForReselection
    {
        public QuestionInformationForReselection(Question question, List<QuestionSectionInformation> questionSections)
        {
            SelectedQuestion = question;
            QuestionSections = questionSections;
        }

        /// <summary>A shown question the user answers: kept by the model question it stands for (none for a dimension).</summary>
        public QuestionInformationForReselection(QuestionInformation question, List<QuestionSectionInformation> questionSections)
            : this(question.Question, questionSections)
        {
        }

        public Question SelectedQuestion { get; private set; }
        public List<QuestionSectionInformation> QuestionSections { get; private set; }
    }
}
