using System;

namespace WeltaRia
{
    /// <summary>An answer kept apart from its question: the answer, its question and group.</summary>
    [Serializable]
    public class DetachedAnswer
    {
        public DetachedAnswer(Answer answer, Guid questionID, Guid groupID)
        {
            Answer = answer;
            QuestionID = questionID;
            GroupID = groupID;
        }

        public Answer Answer { get; }
        public Guid QuestionID { get; }
        public Guid GroupID { get; }
    }
}
