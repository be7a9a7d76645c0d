using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    /// <summary>One line to build: its quantity, its room and its answers to the build-more questions.</summary>
    public class BuildMoreLine
    {
        public float Quantity { get; set; }
        public string RoomComment { get; set; }
        public List<BuildMoreQuestionAnswer> QuestionAnswers { get; set; }
    }

    /// <summary>A line's answer to one build-more question: the answer's backend name, or the typed text or number.</summary>
    public class BuildMoreQuestionAnswer
    {
        public string CommonDescriptor { get; set; }
        public BuildMoreQuestionDisplayType QuestionDisplayType { get; set; }
        public string Answer { get; set; }
    }
}
