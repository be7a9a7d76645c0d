using System.Collections;
using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    public partial class BusinessLogicQandA
    {
        /// <summary>
        /// A window set's layout question changed since the group was last updated. Nothing in the
        /// model records such a change (an answer is set on the question at once), so nothing is done.
        /// </summary>
        public static void AttemptLayoutQuestionChangeUpdate(AWindowGroup windowGroup, AddFormBusinessLogic addFormBusinessLogic,
            ConfiguratorAppObject appObject, ParadigmPlusAppConfig appConfig)
        {
        }

        /// <summary>
        /// The product selection section shown for a selected unit in DEC mode: the one given,
        /// else a new one on the top of the product tree. The other arguments are not read.
        /// </summary>
        public static QuestionSectionInformation RefreshProductSelectionQuestions(QuestionSectionInformation productSelectionSection, ArrayList productTree,
            bool productSelectionIsForChangeWorkflow, bool forSelectedUnits, AWindowset selectedWindowset, int selectedWindowsetIndex, AWindowGroup windowGroup,
            MultiBrandDataAccess allDataAccess, bool refreshProperties, int questionIndex, int answerIndex)
        {
            return productSelectionSection ?? NewProductSelectionSection();
        }

        /// <summary>A product selection section holding the top question of the product tree (answered with its top nodes).</summary>
        internal static QuestionSectionInformation NewProductSelectionSection()
        {
            var top = new QuestionInformation { UniqueIdentifier = TOP_LEVEL_PRODUCT_SELECTION_QUESTION_ID, SubQuestions = new List<QuestionInformation>() };
            return new QuestionSectionInformation { SubQuestions = new List<QuestionInformation> { top } };
        }
    }
}
