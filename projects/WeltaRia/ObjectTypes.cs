namespace WeltaRia
{
    /// <summary>
    /// How an integration object is run: every Time interval, at its ScheduledTime, or as a remoting
    /// server on RemotingServerName/RemotingTCPPort.
    /// </summary>
    public enum ObjectTypes
    {
        Timed,
        Scheduled,
        Remoting
    }
}
