using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The header of a preference group.</summary>
    public class clsPrefHeader
    {

        public string Name { get; set; }

        public List<clsPrefQuestion> Questions { get; } = new List<clsPrefQuestion>();

        public void AddQuestion(clsPrefQuestion question)
        {
            Questions.Add(question);
        }
    }
}
