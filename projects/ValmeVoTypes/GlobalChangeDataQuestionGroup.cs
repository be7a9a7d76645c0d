using System.Collections.Generic;

namespace ValmeVoTypes
{
    /// <summary>A header of a brand's global changes and the questions under it.</summary>
    public class GlobalChangeDataQuestionGroup
    {
        public GlobalChangeDataQuestionGroup(string name, List<GlobalChangeDataQuestion> questions)
        {
            Name = name;
            Questions = questions;
        }

        public string Name { get; set; }
        public List<GlobalChangeDataQuestion> Questions { get; set; }
    }
}
