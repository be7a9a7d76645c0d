using System;

namespace WeltaRiaEditor.ProductLists
{
    /// <summary>
    /// A question and answer pair, the key of the product list's question-answer to tile mapping
    /// (IEditorDataAccess.GetProductListQAToTileMapping); equal pairs find the same tiles.
    /// </summary>
    public struct ProductListQuestionAnswerKey
    {
        public ProductListQuestionAnswerKey(Guid questionID, Guid answerID)
        {
            QuestionID = questionID;
            AnswerID = answerID;
        }

        public Guid QuestionID { get; }

        public Guid AnswerID { get; }
    }
}
