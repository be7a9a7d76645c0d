using TormeVex;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    public partial class ItemBusinessLogic
    {
        /// <summary>
        /// Applies a product selection answer. A tree node answer drops the questions after the one
        /// answered and asks next for the node's children; a window set (its tree node or image) is
        /// loaded from its brand's data access and its layout questions are asked next. A layout
        /// answer is set on the selected window set. The next question is the first unanswered one
        /// after the answered one; none (-1) once the window set's layout questions are answered.
        /// </summary>
        public SelectProductSelectionAnswerResult SelectProductSelectionAnswer(SelectProductSelectionAnswerParams parameters, AnsweredBy answeredBy)
        {
            var section = parameters.ProductSelectionSection;
            var index = parameters.QuestionIndex;
            var answer = parameters.SourceAnswer;
            var windowset = parameters.ProductSelectionWindowset;

            var windowsetID = 0;
            var brandID = 0;
            var windowsetNode = answer.TreeNode as WindowSetTreeNode;
            var windowsetImage = answer.ProductTreeImage as WindowSetImages;
            if (windowsetNode != null)
            {
                windowsetID = windowsetNode.WindowSetID;
                brandID = windowsetNode.BrandID;
            }
            else if (windowsetImage != null)
            {
                windowsetID = windowsetImage.WindowSetID;
                brandID = windowsetImage.BrandID;
            }

            if (windowsetID != 0 || answer.TreeNode != null)
            {
                section.SubQuestions.RemoveRange(index + 1, section.SubQuestions.Count - index - 1);
                if (windowsetID != 0)
                {
                    windowset = parameters.AddFormBusinessLogic.RetrieveChosenWindowsetObject(windowsetID, brandID, parameters.WindowGroup, false,
                        parameters.CurrentConfiguratorState == CurrentConfiguratorState.ProductSelectionForMulledUnit);
                    if (windowset != null)
                    {
                        AddLayoutQuestions(section, windowset);
                    }
                }
                else
                {
                    windowset = null;
                    section.SubQuestions.Add(new QuestionInformation
                    {
                        QuestionText = answer.TreeNode.DisplayName,
                        UniqueIdentifier = answer.TreeNode.UniqueID,
                        BrandID = answer.TreeNode.BrandID,
                        TreeNode = answer.TreeNode,
                        QuestionType = QuestionTypes.PickList,
                    });
                }
            }
            else if (parameters.Question.QuestionClass == QuestionClass.LayoutQuestion && answer.Answer != null && windowset != null)
            {
                parameters.BusinessLogicLayoutQuestions.SetAnswer(parameters.Question.Question, answer.Answer.ID, windowset, answeredBy);
            }

            var result = new SelectProductSelectionAnswerResult { ProductSelectionWindowset = windowset, NewQuestionIndex = -1 };
            for (var i = index + 1; i < section.SubQuestions.Count; i++)
            {
                var question = section.SubQuestions[i];
                if (question.Question == null || question.Question.CurrentAnswer == null)
                {
                    result.NewQuestionIndex = i;
                    break;
                }
            }
            return result;
        }
    }
}
