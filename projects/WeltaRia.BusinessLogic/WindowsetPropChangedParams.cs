namespace WeltaRia.BusinessLogic
{
    /// <summary>The kinds of window set question the configurator's tree answers (WeltaRia.Client parses their names).</summary>
    public enum WindowSetQuestionEnum
    {
        TipToTipDimension,
        TipToTipDistanceUpdateTextboxDropdown
    }

    /// <summary>What a window set question's tree node carries: its kind, dimension and window set.</summary>
    public class WindowSetQuestionTag
    {
        public WindowSetQuestionEnum eType { get; set; }
        public Dimension oD { get; set; }
        public AWindowset oWS { get; set; }
    }

    /// <summary>An answer given to a window set question: a chosen answer, or the text typed.</summary>
    public class PropChangedAnswer
    {
        public PropChangedAnswer(Answer answer)
        {
            Answer = answer;
        }

        public PropChangedAnswer(string value)
        {
            Value = value;
        }

        public Answer Answer { get; private set; }
        public string Value { get; private set; }
    }

    /// <summary>A change of a window set question's answer, as the Q&amp;A logic applies it.</summary>
    public class WindowsetPropChangedParams
    {
        public WindowsetPropChangedParams(Dimension dimension, PropChangedAnswer answer, WindowSetQuestionEnum questionType, AWindowset windowset,
            AWindowGroup windowGroup, bool displayOnly, DimensionList tipToTipDimensions)
        {
            Dimension = dimension;
            Answer = answer;
            QuestionType = questionType;
            Windowset = windowset;
            WindowGroup = windowGroup;
            DisplayOnly = displayOnly;
            TipToTipDimensions = tipToTipDimensions;
        }

        public Dimension Dimension { get; private set; }
        public PropChangedAnswer Answer { get; private set; }
        public WindowSetQuestionEnum QuestionType { get; private set; }
        public AWindowset Windowset { get; private set; }
        public AWindowGroup WindowGroup { get; private set; }
        public bool DisplayOnly { get; private set; }
        public DimensionList TipToTipDimensions { get; set; }
    }
}
