/*
 * Pairs a question ID with an answer ID, together with group and order data. Equality and hashing
 * use only the two IDs, so pairs that differ only in group, level or order compare equal.
 */
using System;

namespace WeltaRia.Data
{
    /// <summary>A question and one of its answers.</summary>
    public class QAPair
    {

        public Guid GroupID { get; set; }

        public QAPairQuestionLevel QuestionLevel { get; set; }

        public int GroupOrder { get; set; }

        public int QuestionOrder { get; set; }

        public Guid QuestionID { get; set; }

        public Guid AnswerID { get; set; }

        public QAPair()
        {
        }

        /// <summary>
        /// This constructor leaves GroupID, QuestionLevel and both orders at their defaults.
        /// </summary>
        public QAPair(Guid questionID, Guid answerID)
        {
            QuestionID = questionID;
            AnswerID = answerID;
        }

        public override bool Equals(object obj)
        {
            QAPair other = obj as QAPair;
            return other != null && other.QuestionID == QuestionID && other.AnswerID == AnswerID;
        }

        public override int GetHashCode()
        {
            // XOR is symmetric, so a pair with its question and answer IDs swapped hashes the
            // same, but Equals still tells the two apart.
            return QuestionID.GetHashCode() ^ AnswerID.GetHashCode();
        }
    }
}
