namespace WeltaRia
{
    /// <summary>The kind of question whose extra fields are read.</summary>
    public enum QuestionExtraFieldType
    {
        // numbered as the editor's copy (its generated enums), under which it stores the fields
        Undefined = 0,
        Window = 1,
        Wrapping = 2,
        WindowDimension = 3,
        WindowsetDimension = 4,
        GrillePatternQuestion = 8,
        WindowsetLayout = 16,
        // the kinds the data access reads by kind alone
        Webset,
        DimensionId,
        QuestionInstanceId,
        QuestionInstanceStatus,
        WindowSetStatus,
        AnswerIdentifier,
        DataMethod,
    }
}
