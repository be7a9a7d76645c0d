using System;
using System.Collections;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;
using System.Collections.Generic;

namespace WeltaRia
{
    [Serializable]
    public partial class QuestionGroupList : List<QuestionGroup>
    {
        /// <summary>
        /// The group with this back-end name in any case, or null, as the question list finds a
        /// question: the pieces name one group in several cases (WeltaRia.PKLibrary's "Internal use", elsewhere "Internal Use").
        /// </summary>
        public QuestionGroup this[string BackendName]
        {
            get { return Find(group => string.Equals(group.BackendName, BackendName, StringComparison.OrdinalIgnoreCase)); }
        }

        /// <summary>Copies of the groups, so that a calculation on them leaves these unchanged.</summary>
        public QuestionGroupList Clone()
        {
            QuestionGroupList copy = new QuestionGroupList();
            foreach (QuestionGroup group in this)
                copy.Add(group.Clone());
            return copy;
        }

        /// <summary>The question of that ID in any of the groups; null when none has it.</summary>
        public Question FindQuestion(Guid questionID)
        {
            foreach (QuestionGroup group in this)
            {
                Question question = group.Questions.Find(q => q.QuestionID == questionID);
                if (question != null)
                {
                    return question;
                }
            }
            return null;
        }

        public QuestionGroup this[System.Guid id]
        {
            get { return Find(g => g.ID == id); }
        }

        /// <summary>The first question of that backend name in the groups; Nothing when there is none.</summary>
        public Question FindQuestion(string BackendName)
        {
            foreach (QuestionGroup group in this)
            {
                Question question = group.Questions[BackendName];
                if (question != null)
                    return question;
            }
            return null;
        }

        /// <summary>The group of that backend name (as text IDs callers pass).</summary>
        public QuestionGroup ItemByID(string BackendName)
        {
            return this[BackendName];
        }
    }
}
