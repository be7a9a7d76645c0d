namespace WeltaRia
{
    /// <summary>The kind of question whose extra fields are read.</summary>
    public enum QuestionExtraFieldType
    {
        Webset,
        DimensionId,
        QuestionInstanceId,
        QuestionInstanceStatus,
        WindowSetStatus,
        AnswerIdentifier,
        DataMethod,
        Undefined,
        Window,
        WindowsetDimension,
        WindowDimension,
        GrillePatternQuestion,
        WindowsetLayout,
        Wrapping,
    }
}
