/*
 * Links one question item to a list of answer items, and provides a list of such links that can
 * deep-copy itself and find a link by the question's Guid. A new link starts with an empty answer
 * list and an empty question item rather than nulls.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor
{
	public class GenericQuestionToGenericAnswer
	{
        public GenericQuestionAnswerObject Question { get; set;}

	    public GenericQuestionAnswerObjectList Answers { get; set; }

	    public GenericQuestionToGenericAnswer()
        {
            Answers = new GenericQuestionAnswerObjectList();
            Question = new GenericQuestionAnswerObject();
        }

        public GenericQuestionToGenericAnswer Clone()
        {
            // Both the question and each answer are cloned, so the copy can be edited without
            // touching the source.
            return new GenericQuestionToGenericAnswer()
                       {
                           Answers = this.Answers.Clone(),
                           Question = this.Question.Clone()
                       };
        }

        public override string ToString()
        {
            return this.Question.ToString();
        }
	}

    public class GenericQuestionToGenericAnswerList : List<GenericQuestionToGenericAnswer>
    {
        #region <Constructors>
        public GenericQuestionToGenericAnswerList() {}

        public GenericQuestionToGenericAnswerList(int capacity) : base(capacity) {}

        public GenericQuestionToGenericAnswerList(IEnumerable<GenericQuestionToGenericAnswer> collection) : base(collection) {}
        #endregion

        public GenericQuestionToGenericAnswerList Clone()
        {
            return new GenericQuestionToGenericAnswerList(this.Select(x=>x.Clone()));
        
        }

        public GenericQuestionToGenericAnswer GetByQuestion(GenericQuestionAnswerObject Question)
        {
            // Matches by the question's Guid only and ignores its other fields; a null argument
            // throws here when ID is read.
            return this.GetByQuestion(Question.ID);
        }

        public GenericQuestionToGenericAnswer GetByQuestion(Guid questionID)
        {
            // New links carry Guid.Empty, so searching for Guid.Empty finds the first link whose
            // question ID was never set.
            return this.FirstOrDefault(item => item.Question.ID.Equals(questionID));
        }

    }
}
