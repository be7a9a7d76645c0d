/*
 * A list of question and answer pairs with a deep copy, a filter by question, and a lookup by both
 * IDs.
 */
using System;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The question and answer pairs an item applies to.</summary>
    public class GenericQuestionToAnswerList : List<GenericQuestionToAnswer>
    {
        /// <summary>
        /// Builds new pairs, so editing a copied pair leaves the source as it was.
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
        /// Holds the same pair instances, not copies; empty when none match.
        /// </summary>
        public GenericQuestionToAnswerList GetByQuestion(Guid Question)
        {
            GenericQuestionToAnswerList result = new GenericQuestionToAnswerList();
            result.AddRange(this.FindAll(gqa => gqa.QuestionID.Equals(Question)));
            return result;
        }

        public bool Contains(Guid QuestionID, Guid AnswerID)
        {
            // Matches by value on both IDs, not by instance.
            return this.Contains(new GenericQuestionToAnswer(QuestionID, AnswerID));
        }
    }
}
