using System;
using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// A question as the configurator shows it. A question that differs between the selected units
    /// holds one breakout question a unit in SubQuestions; each breakout knows its position there.
    /// </summary>
    public partial class QuestionInformation
    {
        public string QuestionText { get; set; }
        public QuestionClass QuestionClass { get; set; }
        public Guid UniqueIdentifier { get; set; }
        public bool IsDiffersBreakoutQuestion { get; set; }
        public int DiffersBreakoutIndex { get; set; }
        public List<QuestionInformation> SubQuestions { get; set; }

        /// <summary>The brand whose data access holds the question.</summary>
        public int BrandID { get; set; }

        /// <summary>The question shown, when it is a question.</summary>
        public Question Question { get; set; }

        /// <summary>The dimension shown, when it is a dimension.</summary>
        public Dimension Dimension { get; set; }

        /// <summary>The mull question shown, when it is an extensible mull question.</summary>
        public ExtensibleMullQuestion ExtensibleMullQuestion { get; set; }

        /// <summary>The ID of the grille pattern question shown, as text; null when there is none.</summary>
        public string GetTrueGrillePatternQuestionID()
        {
            return Question == null ? null : Question.QuestionID.ToString();
        }
    }
}
