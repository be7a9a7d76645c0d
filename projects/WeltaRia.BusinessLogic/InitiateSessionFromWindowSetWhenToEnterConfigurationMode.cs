namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// When a session started from a window set leaves product selection for configuration.
    /// </summary>
    public enum InitiateSessionFromWindowSetWhenToEnterConfigurationMode
    {
        NoUnansweredLayoutQuestions,
        NoUserChoicesForLayoutQuestions,
    }
}
