namespace BaseCampService
{
    /// <summary>The intensive processes of which only one of a pair may run at a time.</summary>
    internal enum TryRunCases
    {
        Autoloader,
        Updater,
        Integration,
        IntegrationUpdates
    }
}
