using System.Collections.Generic;

namespace WeltaRia
{
    public class AnswerList : List<Answer> { }
}
