using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>A question of a preference.</summary>
    public class clsPrefQuestion
    {

        public QuestionTypes QuestionType { get; set; }

        public string Name { get; set; }

        public List<clsPrefAnswer> Answers { get; } = new List<clsPrefAnswer>();

        public void AddAnswer(clsPrefAnswer answer)
        {
            Answers.Add(answer);
        }
    }
}
