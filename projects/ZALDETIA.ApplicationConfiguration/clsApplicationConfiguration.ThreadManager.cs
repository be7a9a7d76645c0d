namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>Written from WeltaRia.ThreadManager (the client's background threads).</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>Whether the configurator's data is preloaded on a thread at the start.</summary>
        public bool PreLoadConfiguratorData { get; private set; }
        /// <summary>Whether the configurator's PK cache is loaded on a thread at the start.</summary>
        public bool PKCacheEnabled { get; private set; }
        /// <summary>Whether the user's changed quotes are uploaded by a thread.</summary>
        public bool AutoUploadQuotes { get; private set; }
        /// <summary>Whether an external user's downloaded quotes are kept in step with the server by a thread.</summary>
        public bool DeleteExternalQuotesOnThread { get; private set; }
        /// <summary>Whether a terminal session is closed when a maintenance release replaces the shared client.</summary>
        public bool ForceTerminalServicesShutdown { get; private set; }
        /// <summary>How often, in minutes, an external user's downloaded quotes are checked against the server.</summary>
        public int SynchronizeExternalUserDownloadedQuotesIntervalMinutes { get; private set; } = 60;
        /// <summary>How often, in milliseconds, the changed quotes are uploaded.</summary>
        public int UploadQuoteThreadTime { get; private set; } = 30000;
        /// <summary>The FENMERO remoting server the client works through, when one is configured and enabled.</summary>
        public FENMERORemotingSettings FENMERORemotingConfiguration { get; private set; } = new FENMERORemotingSettings();
    }

    /// <summary>Written from WeltaRia.ThreadManager. The remoting configuration in force.</summary>
    public class FENMERORemotingSettings
    {
        public FENMERORemotingConfiguration ActiveConfig { get; } = new FENMERORemotingConfiguration(null, 0, null);
    }
}
