using System;

namespace WeltaRia
{
    /// <summary>The common PK script object of a brand.</summary>
    public abstract class AVSACommon : AVSAObject
    {

        public DateTime MarkupDate { get; set; }

        public bool CommentRoomFieldEdited { get; set; }

        public string GroupName { get; set; }

        public string CommentRoomField { get; set; }

        public QuestionGroupList WrappingQuestionGroups { get; set; }
    }
}
