using System.Collections.Generic;
using TormeVex;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The special order questions of the session's Q&amp;A.</summary>
    public partial class BusinessLogicQandA
    {
        /// <summary>The special order question (the one that says whether the unit is a special order); none when the Q&amp;A holds none.</summary>
        public static QuestionInformation CheckForSpecialOrderQuestion(List<QuestionSectionInformation> sections)
        {
            foreach (var question in QuestionSectionInformation.EnumerateQuestions(sections))
            {
                var found = FindSpecialOrderQuestion(question);
                if (found != null)
                {
                    return found;
                }
            }

            return null;
        }

        /// <summary>
        /// Whether the context asks the special order notes question before finishing. Nothing in
        /// the tree names such a context, so none does.
        /// </summary>
        public static bool ContextShowsSpecialOrderNotesQuestion(WebConfiguratorContext context)
        {
            return false;
        }

        private static QuestionInformation FindSpecialOrderQuestion(QuestionInformation question)
        {
            if (question.IsSpecialOrder.HasValue)
            {
                return question;
            }

            foreach (var sub in question.SubQuestions ?? new List<QuestionInformation>())
            {
                var found = FindSpecialOrderQuestion(sub);
                if (found != null)
                {
                    return found;
                }
            }

            return null;
        }
    }
}
