using System.Collections.Generic;

namespace ValmeVoTypes
{
    /// <summary>A visible question of a brand's global changes, with its answers.</summary>
    public class GlobalChangeDataQuestion
    {
        public GlobalChangeDataQuestion(string name, List<GlobalChangeDataAnswer> answers)
        {
            Name = name;
            Answers = answers;
        }

        public string Name { get; set; }
        public List<GlobalChangeDataAnswer> Answers { get; set; }
    }
}
