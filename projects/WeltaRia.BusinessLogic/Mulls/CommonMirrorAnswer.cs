namespace WeltaRia.BusinessLogic
{
    /// <summary>The mirror answer the selected mulls share.</summary>
    public enum CommonMirrorAnswer
    {
        NotSet,
        No,
        Yes,
        AnswersDiffer
    }
}
