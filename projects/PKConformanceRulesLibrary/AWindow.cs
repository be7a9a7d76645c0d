using System.Collections.Generic;

namespace WeltaRia
{
    public class AWindow
    {
        public List<QuestionGroup> QuestionGroups { get; } = new List<QuestionGroup>();
    }
}
