using System.Collections.Generic;

namespace WeltaRia
{
    public class AnswerList : List<Answer> {

        /// <summary>The answer of the integer ID; null when none has it.</summary>
        public AnswerInt AnswerWithID(int id)
        {
            return (AnswerInt)Find(a => a is AnswerInt && ((AnswerInt)a).IntID == id);
        }
    }
}
