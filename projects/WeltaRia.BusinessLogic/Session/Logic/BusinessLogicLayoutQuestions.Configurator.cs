using System;
using System.Collections.Generic;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    public partial class BusinessLogicLayoutQuestions
    {
        /// <summary>The answers a nomenclature search result requires of the window set: nothing in the tree names any, so none is applied and no question is kept.</summary>
        public void ApplyRequiredAnswersForSearchResult(AWindowGroup windowGroup, AWindowset windowset, ref Dictionary<Guid, HashSet<Guid>> questionsToKeep, NomenclatureRoles role)
        {
        }

        /// <summary>The first shown, unanswered layout question of the window set (of those kept, when a list is given); false when there is none.</summary>
        public static bool LayoutQuestionsNeedInput(AWindowset windowset, out Question unansweredQuestion, Dictionary<Guid, HashSet<Guid>> questionsToKeep)
        {
            unansweredQuestion = windowset.LayoutQuestions.Find(q => q.Visible && q.CurrentAnswer == null
                && (questionsToKeep == null || !questionsToKeep.ContainsKey(windowset.ID) || questionsToKeep[windowset.ID].Contains(q.QuestionID)));
            return unansweredQuestion != null;
        }
    }
}
