using TormeVex;
using System;

namespace WeltaRia
{
    /// <summary>A question and answer of an NFRC group: the question, the answer and its value.</summary>
    [Serializable]
    public class NFRCQandA2
    {
        public string Question { get; set; }
        public string Answer { get; set; }
        public string Value { get; set; }

        public static NFRCQandA2 Create(string question, string answer, string value)
        {
            return new NFRCQandA2 { Question = question, Answer = answer, Value = value };
        }
    }
}
