using TormeVex;
using System;

namespace WeltaRia
{
    /// <summary>A question and answer of an NFRC group: the question's group, the question and the answer.</summary>
    [Serializable]
    public class NFRCQandA2
    {
        public string Question { get; set; }
        public string Answer { get; set; }
        public string QuestionGroup { get; set; }

        public static NFRCQandA2 Create(string questionGroup, string question, string answer)
        {
            return new NFRCQandA2 { QuestionGroup = questionGroup, Question = question, Answer = answer };
        }
    }
}
