using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The header of a preference group.</summary>
    public class clsPrefHeader
    {

        public string Name { get; set; }

        public List<clsPrefQuestion> Questions { get; set; } = new List<clsPrefQuestion>();

        public void AddQuestion(clsPrefQuestion question)
        {
            Questions.Add(question);
        }

        /// <summary>The preference screen's header list shows the headers by name.</summary>
        public override string ToString()
        {
            return Name;
        }
    }
}
