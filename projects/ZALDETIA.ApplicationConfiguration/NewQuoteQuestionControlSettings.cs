namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>A limit on a new quote question's answer (dates in the future or past only).</summary>
    public enum NewQuoteQuestionControlSettings
    {
        NoSetting,
        FutureOnly,
        PastOnly
    }
}
