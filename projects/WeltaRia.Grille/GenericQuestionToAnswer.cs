using System;

namespace WeltaRia
{
    /// <summary>
    /// A question and one of its answers. Value equality on both IDs, so pairs serve as dictionary
    /// keys (the editor keeps its own copy of this class).
    /// </summary>
    public class GenericQuestionToAnswer : IEquatable<GenericQuestionToAnswer>
    {
        public Guid QuestionID { get; set; }
        public Guid AnswerID { get; set; }

        public GenericQuestionToAnswer(Guid gQuestionID, Guid gAnswerID)
        {
            this.QuestionID = gQuestionID;
            this.AnswerID = gAnswerID;
        }

        public GenericQuestionToAnswer Clone()
        {
            return new GenericQuestionToAnswer(this.QuestionID, this.AnswerID);
        }

        public bool Equals(GenericQuestionToAnswer other)
        {
            return !ReferenceEquals(other, null) && this.AnswerID.Equals(other.AnswerID) && this.QuestionID.Equals(other.QuestionID);
        }

        public override bool Equals(object obj)
        {
            return this.Equals(obj as GenericQuestionToAnswer);
        }

        public override int GetHashCode()
        {
            return this.AnswerID.GetHashCode() ^ this.QuestionID.GetHashCode();
        }

        public GenericQuestionToAnswer()
        {
        }
    }
}
