using System.Collections.Generic;

namespace WeltaRia
{
    public class QuestionGroup
    {
        public List<Question> Questions { get; } = new List<Question>();
    }
}
