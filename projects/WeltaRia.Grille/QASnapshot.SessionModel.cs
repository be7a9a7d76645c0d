using System;

namespace WeltaRia
{
    /// <summary>A question's answer at one moment, with the unit it belongs to, so that a later snapshot shows what changed.</summary>
    [Serializable]
    public class QASnapshot
    {
        /// <summary>The window, window set or group the question belongs to.</summary>
        public Guid ObjectID { get; set; }
        /// <summary>The name the unit is shown under.</summary>
        public string ObjectName { get; set; }
        public Guid QuestionID { get; set; }
        public string QuestionName { get; set; }
        public string QuestionDisplayName { get; set; }
        /// <summary>The chosen answer's back-end name; null when none is chosen.</summary>
        public string AnswerName { get; set; }
        public string AnswerDisplayName { get; set; }
        /// <summary>The chosen answer's ID; null when none is chosen.</summary>
        public Guid? AnswerID { get; set; }
        public QuestionTypes QuestionType { get; set; }
        /// <summary>The window set's ID; empty for a group's question.</summary>
        public Guid WindowSetID { get; set; }
        /// <summary>A typed answer, or the number answered.</summary>
        public string Value { get; set; }
        public bool Visible { get; set; }
    }
}
