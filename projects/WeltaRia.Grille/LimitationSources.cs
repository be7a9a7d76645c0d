namespace WeltaRia
{
    /// <summary>Which data access a limitation was raised from: the brand's, or the legacy one.</summary>
    public enum LimitationSources
    {
        AppDataAccess,
        LegacyAppDataAccess,
    }
}
