namespace WeltaRia
{
    /// <summary>How a mull question is answered.</summary>
    public enum MullQuestionTypes
    {
        NumberEntry,
        AnswerBased,
        Float,
        MCHoriz,
        SELECTIONLIST,
        FreeNumeric,
    }
}
