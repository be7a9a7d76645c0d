using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The answers of an extensible mull question, found by their integer ID or backend name.</summary>
    public class ExtensibleMullAnswerList : AnswerList
    {
        public ExtensibleMullAnswerList(IEnumerable<Answer> Answers)
        {
            AddRange(Answers);
        }

        /// <summary>The answer of that integer ID; null when none has it.</summary>
        public ExtensibleMullAnswer AnswerWithID(int id)
        {
            return (ExtensibleMullAnswer)Find(a => a is ExtensibleMullAnswer && ((ExtensibleMullAnswer)a).IntID == id);
        }

        /// <summary>The answer of that backend name; null when there is none.</summary>
        public new ExtensibleMullAnswer this[string BackendName]
        {
            get { return (ExtensibleMullAnswer)Find(a => a is ExtensibleMullAnswer && a.BackendName == BackendName); }
        }
    }
}
