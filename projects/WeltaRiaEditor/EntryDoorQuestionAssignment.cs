/*
 * Records how one question is assigned to entry doors: its category, whether it is the main glass
 * question, and two ordering values. A list type supports lookup and removal by question ID. Clone
 * copies every field, and all of them are value types, so copies are independent.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor
{
    public class EntryDoorQuestionAssignment
    {
        public Guid QuestionID { get; set; }

        public EntryDoorQuestionCategories Category { get; set; }

        public bool MainGlassQuestion { get; set; }

        public int FilterOrder { get; set; }

        public int DefinitionOrder { get; set; }

        /// <summary>
        /// The defaults mark an unassigned entry: NotSet category, -1 for both orders and an empty
        /// question ID.
        /// </summary>
        public EntryDoorQuestionAssignment()
        {
            this.Category = EntryDoorQuestionCategories.NotSet;
            this.DefinitionOrder = -1;
            this.FilterOrder = -1;
            this.MainGlassQuestion = false;
            this.QuestionID = Guid.Empty;
        }

        public EntryDoorQuestionAssignment Clone()
        {
            EntryDoorQuestionAssignment retval = new EntryDoorQuestionAssignment()
            {
                Category = this.Category,
                DefinitionOrder = this.DefinitionOrder,
                FilterOrder = this.FilterOrder,
                MainGlassQuestion = this.MainGlassQuestion,
                QuestionID = this.QuestionID
            };

            return retval;
        }
    }

    public class EntryDoorQuestionAssignmentList : System.Collections.Generic.List<EntryDoorQuestionAssignment>
    {
        public EntryDoorQuestionAssignmentList() : base() { }
        public EntryDoorQuestionAssignmentList(int capacity) : base(capacity) { }
        public EntryDoorQuestionAssignmentList(IEnumerable<EntryDoorQuestionAssignment> collection) : base(collection) { }

        public EntryDoorQuestionAssignmentList Clone()
        {
            return new EntryDoorQuestionAssignmentList(this.Select(next => next.Clone()));
        }

        public bool ContainsQuestion(Guid questionID)
        {
            return this.Any(q => q.QuestionID.Equals(questionID));
        }

        /// <summary>
        /// Returns a new list holding the same assignment objects, so edits to an item show through
        /// in this list.
        /// </summary>
        public EntryDoorQuestionAssignmentList GetByCategory(EntryDoorQuestionCategories category)
        {
            return new EntryDoorQuestionAssignmentList(this.Where(q => q.Category == category));
        }

        /// <summary>
        /// Returns the first assignment with the ID, or null when there is none.
        /// </summary>
        public EntryDoorQuestionAssignment GetByQuestion(Guid questionID)
        {
            return (this.Where(q => q.QuestionID.Equals(questionID))).FirstOrDefault();
        }

        /// <summary>
        /// Removes only the first match. If the list holds the same question ID twice, the second
        /// entry stays, and a missing ID does nothing.
        /// </summary>
        public void RemoveByQuestion(Guid questionID)
        {
            EntryDoorQuestionAssignment hit = this.GetByQuestion(questionID);
            if (hit != null)
            {
                this.Remove(hit);
            }
        }
    }
}
