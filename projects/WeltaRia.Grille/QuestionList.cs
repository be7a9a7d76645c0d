using System;
using System.Collections.Generic;

namespace WeltaRia
{
    public class QuestionList : List<Question>, ICloneable
    {
        /// <summary>A list of copies of the questions.</summary>
        public object Clone()
        {
            QuestionList copy = new QuestionList();
            foreach (Question question in this)
                copy.Add(question.Clone());
            return copy;
        }
    }
}
