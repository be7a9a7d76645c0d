using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The names a configured unit takes from its assessment.</summary>
    public static partial class BusinessLogicNomenclature
    {
        /// <summary>
        /// Flags the questions whose answers match the assessment's. Nothing in the tree shows what a
        /// flag is or who reads it, so nothing is flagged.
        /// </summary>
        public static void FlagMatchesAssessment(AWindowGroup windowGroup, AWindowGroup assessmentWindowGroup, List<QuestionSectionInformation> questionSections)
        {
        }
    }
}
