using System;
using System.Collections.Generic;

namespace WeltaRia
{
    [Serializable]
    public partial class QuestionList : List<Question>, ICloneable
    {
        /// <summary>
        /// The question with this back-end name in any case, or null: the pieces name one question
        /// in several cases (the ladder pattern's "ladder Count" and "Ladder Count").
        /// </summary>
        public Question this[string BackendName]
        {
            get { return Find(question => string.Equals(question.BackendName, BackendName, StringComparison.OrdinalIgnoreCase)); }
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

        /// <summary>The visible questions, in order.</summary>
        public QuestionList VisibleQuestions
        {
            get { return new QuestionList(FindAll(q => q.Visible)); }
        }

        public Question ItemByBackEndName(string BackendName)
        {
            return this[BackendName];
        }

        /// <summary>The question of that ID (as text) or, failing that, of that backend name.</summary>
        public Question ItemByID(string ID)
        {
            Guid id;
            if (Guid.TryParse(ID, out id))
                return this[id];
            return this[ID];
        }

        public bool IsDefined(string BackendName)
        {
            return this[BackendName] != null;
        }

        public void HideAllQuestions()
        {
            ForEach(q => q.Visible = false);
        }

        public void ShowAllQuestions()
        {
            ForEach(q => q.Visible = true);
        }

        public void LockAllQuestions(bool locked)
        {
            ForEach(q => q.Locked = locked);
        }
    }
}
