namespace BaseCampCommon
{
    /// <summary>The job a Base Camp service timer runs; handed to the timer callback as its state.</summary>
    public enum TimerObjects
    {
        Autoloader,
        AutoFind,
        Restart,
        PerformanceData,
        Integration,
        IntegrationUpdates,
        EmailQueue
    }
}
