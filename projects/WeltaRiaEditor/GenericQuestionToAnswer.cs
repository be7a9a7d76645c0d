/*
 * Pairs a question ID with an answer ID and gives the pair value equality. Two separate objects
 * with the same IDs therefore count as equal in lists and as dictionary keys. The list type adds
 * first-match lookups by either ID, filters that return new lists sharing the same pair objects,
 * and a check for an exact pair.
 */
using System;

namespace WeltaRiaEditor
{
    public class GenericQuestionToAnswer : IEquatable<GenericQuestionToAnswer>
    {
        public Guid QuestionID { get; set; }
        public Guid AnswerID { get; set; }

        public GenericQuestionToAnswer()
            : this(Guid.Empty, Guid.Empty)
        { }

        public GenericQuestionToAnswer(Guid gQuestionID, Guid gAnswerID)
        {
            this.QuestionID = gQuestionID;
            this.AnswerID = gAnswerID;
        }

        public GenericQuestionToAnswer Clone()
        {
            return new GenericQuestionToAnswer()
            {
                AnswerID = this.AnswerID,
                QuestionID = this.QuestionID
            };
        }

        /// <summary>
        /// Both IDs must match and null is never equal. An object of another type passed to
        /// Equals(object) arrives here as null and so is unequal.
        /// </summary>
        public bool Equals(GenericQuestionToAnswer other)
        {
            if (ReferenceEquals(other, null))
            {
                return false;
            }
            if (this.AnswerID.Equals(other.AnswerID))
            {
                if (this.QuestionID.Equals(other.QuestionID))
                {
                    return true;
                }
            }
            return false;
        }

        public override bool Equals(object obj)
        {
            GenericQuestionToAnswer other = obj as GenericQuestionToAnswer;
            return this.Equals(other);
        }

        /// <summary>
        /// The XOR of the two hashes agrees with Equals, but a pair and its swapped pair hash the
        /// same. The properties are settable, so changing a pair after using it as a dictionary or
        /// set key leaves it filed under its old hash.
        /// </summary>
        public override int GetHashCode()
        {
            return this.AnswerID.GetHashCode() ^ this.QuestionID.GetHashCode();
        }
    }

    public class GenericQuestionToAnswerList : System.Collections.Generic.List<GenericQuestionToAnswer>
    {
        /// <summary>
        /// Copies each pair, so edits to the copy's pairs do not reach the source.
        /// </summary>
        public GenericQuestionToAnswerList Clone()
        {
            GenericQuestionToAnswerList retval = new GenericQuestionToAnswerList();
            foreach (GenericQuestionToAnswer gqa in this)
            {
                retval.Add(gqa.Clone());
            }
            return retval;
        }

        /// <summary>
        /// Returns the first pair for the question, or null. Unlike GetByQuestion, it ignores any
        /// other answers to the same question.
        /// </summary>
        public GenericQuestionToAnswer GetQuestion(Guid Question)
        {
            foreach (GenericQuestionToAnswer gqa in this)
            {
                if (gqa.QuestionID.Equals(Question))
                {
                    return gqa;
                }
            }
            return null;
        }

        public GenericQuestionToAnswer GetAnswer(Guid Answer)
        {
            foreach (GenericQuestionToAnswer gqa in this)
            {
                if (gqa.AnswerID.Equals(Answer))
                {
                    return gqa;
                }
            }
            return null;
        }

        public GenericQuestionToAnswerList GetByAnswer(Guid Answer)
        {
            GenericQuestionToAnswerList result = new GenericQuestionToAnswerList();
            foreach (GenericQuestionToAnswer gqa in this)
            {
                if (gqa.AnswerID.Equals(Answer))
                {
                    result.Add(gqa);
                }
            }
            return result;
        }

        public GenericQuestionToAnswerList GetByQuestion(Guid Question)
        {
            GenericQuestionToAnswerList result = new GenericQuestionToAnswerList();
            foreach (GenericQuestionToAnswer gqa in this)
            {
                if (gqa.QuestionID.Equals(Question))
                {
                    result.Add(gqa);
                }
            }
            return result;
        }

        /// <summary>
        /// Applies the same test as Equals against a pair built from the two IDs, without
        /// allocating one.
        /// </summary>
        public bool Contains(Guid QuestionID, Guid AnswerID)
        {
            foreach (GenericQuestionToAnswer gqa in this)
            {
                if (gqa.AnswerID.Equals(AnswerID))
                {
                    if (gqa.QuestionID.Equals(QuestionID))
                    {
                        return true;
                    }
                }
            }
            return false;
        }
    }
}
