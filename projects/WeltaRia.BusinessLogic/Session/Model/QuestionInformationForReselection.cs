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

        public Question SelectedQuestion { get; private set; }
        public List<QuestionSectionInformation> QuestionSections { get; private set; }
    }
}
