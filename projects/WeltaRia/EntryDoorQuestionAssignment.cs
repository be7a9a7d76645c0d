using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRia
{
    /// <summary>
    /// Stores the information that drives the dropdown lists on the configurator.
    /// </summary>
    public class EntryDoorQuestionAssignment
    {
        #region public properties

        /// <summary>
        /// The guid identifying the question.
        /// </summary>
        public Guid QuestionID { get; set; }

        /// <summary>
        /// Specifies the category of question.
        /// </summary>
        public EntryDoorQuestionCategories Category { get; set; }

        /// <summary>
        /// Flags whether this is the primary question for the category.
        /// </summary>
        public bool MainGlassQuestion { get; set; }

        /// <summary>
        /// Specifies the order for the question in the filtering list.
        /// </summary>
        public int FilterOrder { get; set; }

        /// <summary>
        /// Specifies the order for the question in the defintion gallery.
        /// </summary>
        public int DefinitionOrder { get; set; }

        #endregion public properties

        #region constructors

        /// <summary>
        /// Creates a new instance of the EntryDoorQuestionAssignment class.
        /// </summary>
        public EntryDoorQuestionAssignment()
        {
            // The -1 orders and NotSet mark an assignment that has not been configured.
            Category = EntryDoorQuestionCategories.NotSet;
            DefinitionOrder = -1;
            FilterOrder = -1;
            MainGlassQuestion = false;
            QuestionID = Guid.Empty;
        }

        #endregion constructors

        /// <summary>
        /// Returns a deep copy of this item.
        /// </summary>
        public EntryDoorQuestionAssignment Clone()
        {
            // Every member is a value type, so this copy is complete.
            return new EntryDoorQuestionAssignment()
                       {
                           Category = Category,
                           DefinitionOrder = DefinitionOrder,
                           FilterOrder = FilterOrder,
                           MainGlassQuestion = MainGlassQuestion,
                           QuestionID = QuestionID
                       };
        }
    }

    /// <summary>
    /// A list of EntryDoorQuestionAssignments.
    /// </summary>
    public class EntryDoorQuestionAssignmentList : List<EntryDoorQuestionAssignment>
    {
        #region constructors

        public EntryDoorQuestionAssignmentList()
            : base()
        {
        }

        public EntryDoorQuestionAssignmentList(int capacity)
            : base(capacity)
        {
        }

        public EntryDoorQuestionAssignmentList(IEnumerable<EntryDoorQuestionAssignment> collection) : base (collection)
        {
        }

        #endregion constructors

        /// <summary>
        /// Returns a deep copy of this item.
        /// </summary>
        public EntryDoorQuestionAssignmentList Clone()
        {
            return new EntryDoorQuestionAssignmentList(from next in this select next.Clone());
        }

        public bool ContainsQuestion(Guid questionID)
        {
            return this.Any(q => q.QuestionID.Equals(questionID));
        }

        public EntryDoorQuestionAssignmentList GetByCategory(EntryDoorQuestionCategories category)
        {
            return new EntryDoorQuestionAssignmentList(this.Where(q => q.Category == category));
        }

        public EntryDoorQuestionAssignment GetByQuestion(Guid questionID)
        {
            // Returns the first assignment for the question in list order, or null when there is
            // none.
            return this.Where(q => q.QuestionID.Equals(questionID)).FirstOrDefault();
        }

        /// <summary>
        /// Removes only the first assignment for the question; any later duplicates stay. Nothing
        /// happens when the question is absent.
        /// </summary>
        public void RemoveByQuestion(Guid questionID)
        {
            EntryDoorQuestionAssignment oRemoveMe = GetByQuestion(questionID);

            if (oRemoveMe != null)
                this.Remove(oRemoveMe);
        }
    }
}
