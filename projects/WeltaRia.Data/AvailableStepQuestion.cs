/*
 * Holds one step question's ID, type, backend name and display order, all set once by the
 * constructor and read-only afterwards.
 */
namespace WeltaRia.Data
{
    /// <summary>A question of a step.</summary>
    public class AvailableStepQuestion
    {
        public AvailableStepQuestion(string questionID, AvailableStepQuestionTypes questionType, string backendName, int displayOrder)
        {
            QuestionID = questionID;
            QuestionType = questionType;
            BackendName = backendName;
            DisplayOrder = displayOrder;
        }

        public string QuestionID { get; }
        public AvailableStepQuestionTypes QuestionType { get; }
        public string BackendName { get; }
        /// <summary>
        /// Unlike a step's display order, a question's cannot change after construction.
        /// </summary>
        public int DisplayOrder { get; }
    }
}
