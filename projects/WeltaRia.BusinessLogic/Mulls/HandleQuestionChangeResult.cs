namespace WeltaRia.BusinessLogic
{
    /// <summary>Whether a mull question's answer was applied to the selected mulls.</summary>
    public enum HandleQuestionChangeResult
    {
        AnswerApplied,
        AnswerRejected
    }
}
