using System;
using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// A question as the configurator shows it. A question that differs between the selected units
    /// holds one breakout question a unit in SubQuestions; each breakout knows its position there.
    /// </summary>
    public class QuestionInformation
    {
        public string QuestionText { get; set; }
        public QuestionClass QuestionClass { get; set; }
        public Guid UniqueIdentifier { get; set; }
        public bool IsDiffersBreakoutQuestion { get; set; }
        public int DiffersBreakoutIndex { get; set; }
        public List<QuestionInformation> SubQuestions { get; set; }
    }
}
