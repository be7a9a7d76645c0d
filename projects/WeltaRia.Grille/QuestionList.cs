using System;
using System.Collections.Generic;

namespace WeltaRia
{
    public class QuestionList : List<Question>, ICloneable
    {
        /// <summary>The question with this back-end name, or null.</summary>
        public Question this[string BackendName]
        {
            get { return Find(question => question.BackendName == BackendName); }
        }

        /// <summary>A list of copies of the questions.</summary>
        public object Clone()
        {
            QuestionList copy = new QuestionList();
            foreach (Question question in this)
                copy.Add(question.Clone());
            return copy;
        }

        /// <summary>Adds the questions of other that this list does not hold (by ID).</summary>
        public void Merge(QuestionList other)
        {
            if (other == null)
            {
                return;
            }
            foreach (Question question in other)
            {
                if (!Exists(q => q.QuestionID == question.QuestionID))
                {
                    Add(question);
                }
            }
        }

        public QuestionList()
        {
        }

        public QuestionList(IEnumerable<Question> questions) : base(questions)
        {
        }

        public Question this[System.Guid id]
        {
            get { return Find(q => q.QuestionID == id); }
        }
    }
}
