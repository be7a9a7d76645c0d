namespace TormeVex.TerminalServer
{
    /// <summary>The connection state of a terminal-server session, as the session API returns it.</summary>
    public enum FENMERO_CONNECTSTATE_CLASS
    {
        WTSActive,
        WTSConnected,
        WTSConnectQuery,
        WTSShadow,
        WTSDisconnected,
        WTSIdle,
        WTSListen,
        WTSReset,
        WTSDown,
        WTSInit
    }
}
