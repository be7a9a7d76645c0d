/*
 * Pairs a Question with its Answer in an object derived from MarshalByRefObject, so across an
 * application domain boundary it is used through a proxy rather than copied.
 */
using System;

namespace WeltaRia
{
    public class UpdateLayoutQuestion : MarshalByRefObject
    {
        private Question m_oQuestion;
        private Answer m_oAnswer;

        public UpdateLayoutQuestion()
        {
            m_oQuestion = new Question();
            m_oAnswer = new Answer();
        }

        public UpdateLayoutQuestion(Question question, Answer answer)
        {
            m_oQuestion = question;
            m_oAnswer = answer;
        }

        public Question Question
        {
            get { return m_oQuestion; }
            set { m_oQuestion = value; }
        }

        public Answer Answer
        {
            get { return m_oAnswer; }
            set { m_oAnswer = value; }
        }

        /// <summary>
        /// Calls Clone on both parts and casts the results. Question and Answer must both be
        /// non-null, or the call throws NullReferenceException.
        /// </summary>
        public object Clone()
        {
            UpdateLayoutQuestion answerClone = new UpdateLayoutQuestion
            {
                Question = (Question)Question.Clone(),
                Answer = (Answer)Answer.Clone()
            };

            return answerClone;
        }
    }
}
