/*
 * Hosts a Windows service that does its work on System.Threading timers: it launches and watches
 * external client processes, fetches self-updates and integration files from a web service, and
 * finds client installs on disk and among running processes. OnStart loads the logs, the install
 * identity and the config, then starts a self-update timer, a one-shot cold-start timer and a
 * startup timer. The startup timer starts the other job timers once the web service answers. Most
 * timers share ProcessTimerEvent, which switches on a TimerObjects tag, and paired running flags
 * set by TryLockInstensiveProcess keep long jobs from overlapping. Nested worker classes get logs,
 * paths and a client list, and do one job per Run.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Management;
using System.Security.AccessControl;
using System.Security.Principal;
using System.ServiceProcess;
using System.Text;
using System.Threading;
using System.Timers;
using System.Xml;
using BaseCampCommon;
using BaseCampService.BackgroundTask;
using Xceed.Zip;
using TimeoutException = System.ServiceProcess.TimeoutException;

namespace BaseCampService
{
    /// <summary>
    /// The host passes in an error log that already exists and the install folder. Almost every
    /// file path below is built by appending a backslash-separated name to that folder, so the code
    /// assumes Windows paths.
    /// </summary>
    public class MainService : ServiceBase
    {
        #region Member Variables

        /// <summary>
        /// Retention limits used by ManageLogFiles: recent.log entries are kept for up to 60
        /// minutes, and history, error and updater entries for up to 90 days. RECENT_LOG_HOLD_MINS
        /// is also used as the minutes-per-hour factor in ManageLogFile's age calculation.
        /// </summary>
        private const int RECENT_LOG_HOLD_MINS = 60;
        private const int PTS_LOG_HOLD_DAYS = 90;
        private const int ERROR_LOG_HOLD_DAYS = 90;
        private const int UPDATER_LOG_HOLD_DAYS = 90;
        /// <summary>
        /// Number of one-second retries that CleanUpFile and RemoveIntegration make, so either one
        /// waits at most about 30 seconds on a locked file or folder.
        /// </summary>
        private const int CLEAN_UP_ITERATIONS = 30;

        /// <summary>
        /// Millisecond factors for timer periods. The arithmetic is int, and the largest default
        /// product, 3,600,000 × 3 = 10,800,000, stays well inside int range.
        /// </summary>
        private const int MILLISECONDS_PER_SECOND = 1000;
        private const int MILLISECONDS_PER_MINUTE = 60000;
        private const int MILLISECONDS_PER_HOUR = 3600000;

        /// <summary>
        /// This value only caps the tick period: StartAutoloaderTimer ticks at most every 30
        /// minutes. When DevConfig TicksAutoloader sets it, m_bOverriddenAutoloaderTimerMS also
        /// makes every tick run without the LastAutoload frequency check.
        /// </summary>
        private long m_lAutoloaderTimerMS = MILLISECONDS_PER_HOUR * 3; //default autoloader runs every 3 hours
        /// <summary>
        /// Period of the self-update timer created in OnStart. DevConfig TicksUpdate can replace
        /// it, and because LoadDevConfig runs before that timer is built, the override takes effect
        /// at start.
        /// </summary>
        private long m_lUpdaterTimerMS = MILLISECONDS_PER_HOUR * 3; //default Updater runs every 3 hours
        /// <summary>
        /// Counts failed startup ticks in ProcessStartupEvents; the tenth failure ends the startup
        /// timer.
        /// </summary>
        private int m_iStartupAttemptNumber = 0;
        /// <summary>
        /// Caps the autofind tick so ticks are at most five minutes apart. When DevConfig
        /// TicksAutoFind overrides it, it also becomes the spacing between file-system searches
        /// instead of AutoSearchFrequencyDays.
        /// </summary>
        private int m_iAutoFindMS = MILLISECONDS_PER_HOUR; //default auto find runs every 1 hour
        private int m_iRestartMS = MILLISECONDS_PER_SECOND * 10; //default restarter runs every 10 seconds
        private int m_iPerformanceDataMS = MILLISECONDS_PER_MINUTE * 30; //default performance process will run every 30 minutes
        private int m_iCheckConnectedMS = MILLISECONDS_PER_MINUTE * 15; //default check will run every 15 minutes
        private int m_iIntegrationTimerMS = MILLISECONDS_PER_HOUR; //default integration runs every 1 hour
        private int m_iIntegrationUpdatesTimerMS = MILLISECONDS_PER_HOUR * 3; //default integration updates run every 3 hours
        private int m_iEmailQueueTimerMS = MILLISECONDS_PER_MINUTE * 15; //default email queue runs every 15 minutes
        /// <summary>
        /// Cleared by OnStop. ProcessTimerEvent and ProcessStartupEvents check it, so a tick that
        /// fires during shutdown skips their job work.
        /// </summary>
        private bool m_bRunTimer = false;
        /// <summary>
        /// Running flags for long jobs. The Autoloader/Updater and Integration/IntegrationUpdates
        /// flags are set only inside TryLockInstensiveProcess, and the caller must clear its own
        /// flag when the job ends. A flag left set blocks the partner job as well.
        /// </summary>
        private bool m_bAutoloaderRunning = false;
        private bool m_bUpdaterRunning = false;
        private bool m_bAutoFindRunning = false;
        /// <summary>
        /// Passed to clsProcessAutoloaders. When true, a successful staged autoloader run is logged
        /// with its exit code instead of going on to launch the client's own autoloader.
        /// </summary>
        private bool m_bSuppressClientAutoloaderRun = false; //default to false unless setting otherwise
        /// <summary>
        /// Time of the last file-system autofind in this process. MinValue means not yet known, and
        /// DoTickAutoFind seeds it from the persisted LastAutoFind on first use.
        /// </summary>
        private DateTime m_dtLastAutoSearchFileSystem = DateTime.MinValue;
        /// <summary>
        /// Reference time for the periodic autofind reminder written to recent.log. It starts when
        /// the object is constructed, so the first reminder can come only after at least one day.
        /// </summary>
        private DateTime m_dtLastAutoSearchBalloonMessage = DateTime.Now;
        private bool m_bRestartRunning = false;
        /// <summary>
        /// Set when startup finishes, either through a successful check-in or by giving up after
        /// ten attempts. The performance, integration and autofind ticks do nothing until it is
        /// set.
        /// </summary>
        private bool m_bStartupEventsComplete = false;
        private bool m_bPerformanceDataRunning = false;
        private bool m_bSuppressAutoUpdate = false; //added to prevent auto update for users who want to control when things get updated.
        private bool m_bSuppressIntegrationUpdate = false;
        private bool m_bIntegrationRunning = false;
        private bool m_bIntegrationUpdatesRunning = false;
        private bool m_bEmailQueueRunning = false;
        private bool m_bSuppressAutoFindFileSystem = false;
        private bool m_bSuppressAutoFindRunningProcessesByName = false;
        private bool m_bSuppressAutoFindRunningProcessesWMI = false;
        /// <summary>
        /// Set when DevConfig supplies TicksAutoloader or TicksAutoFind. Each one switches its job
        /// from calendar scheduling (a frequency in hours or days plus a start time) to running on
        /// every tick, or every m_iAutoFindMS.
        /// </summary>
        private bool m_bOverriddenAutoloaderTimerMS = false;
        private bool m_bOverriddenAutoFindFileSystemMS = false;
        private bool m_bSuppressParadigmSync = false;

        /// <summary>
        /// One timer per scheduled job. The job timers call ProcessTimerEvent with a TimerObjects
        /// value as state. Callbacks run on thread-pool threads, so a tick can start while an
        /// earlier one is still running; the running flags guard against that.
        /// </summary>
        private System.Threading.Timer m_oTimerAL = null;
        private System.Threading.Timer m_oTimerAF = null;
        private System.Threading.Timer m_oTimerStartup = null;
        private System.Threading.Timer m_oTimerRestart = null;
        private System.Threading.Timer m_oTimerPerformanceData = null;
        private System.Threading.Timer m_oTimerCheckConnected = null;
        private System.Threading.Timer m_oTimerIntegration = null;
        private System.Threading.Timer m_oTimerIntegrationUpdates = null;
        private System.Threading.Timer m_oTimerSelfUpdate = null;
        private System.Threading.Timer m_oTimerEmailQueue = null;
        private System.Threading.Timer m_oTimerColdStart = null;

        /// <summary>
        /// Paths derived from the install folder. SetupLogFiles fills m_sLogPath and m_sTempPath,
        /// and LoadIntegrationSettings fills m_sIntegrationPath.
        /// </summary>
        private string m_sAppPath = string.Empty;
        private string m_sIntegrationPath = string.Empty;
        private string m_sLogPath = string.Empty;
        private string m_sTempPath = string.Empty;
        /// <summary>
        /// Static so that the static WriteRemoteError can read it. It holds the web service address
        /// chosen by BasecampSpecificURLWebServicesOverride or, taking precedence, by DevConfig. It
        /// stays empty until one of them sets it.
        /// </summary>
        private static string m_sWebServices = string.Empty;
        /// <summary>
        /// Set by LoadDevConfig when a WebServices node exists. It stops the built-in address probe
        /// from replacing the DevConfig address on later ticks.
        /// </summary>
        private bool m_bWebServicesOverriddenByDevConfig = false;
        /// <summary>
        /// Lock object for TryLockInstensiveProcess. It is a string literal, and C# interns
        /// literals, so m_oStartAutoloaderTimerLocker and m_Locker below refer to the same object,
        /// and all three locks serialize against each other.
        /// </summary>
        private string SharedLock = "locker";

        private DateTime m_dLastCycleStart = DateTime.Now.AddDays(-1);

        /// <summary>
        /// Log files created in SetupLogFiles and handed to every worker. The error log is static
        /// and comes from the constructor argument, so static members can write to it before
        /// OnStart.
        /// </summary>
        private LogFile m_oPTSLog = null;
        private static LogFile m_oErrorLog = null;
        private LogFile m_oDebugLog = null;
        private LogFile m_oRecentLog = null;
        private LogFile m_oUpdaterLog = null;

        /// <summary>
        /// Install identity read in GetInstallGuid and passed with the web service calls. It is
        /// static so that WriteRemoteError and the nested classes can read it directly.
        /// </summary>
        private static Guid m_gInstallGuid = Guid.Empty;

        /// <summary>
        /// Client installs read from ClientConfig.config.enc by LoadConfigFiles, and reloaded after
        /// autofind changes the saved file. Workers are given m_oCCList.Clone() rather than this
        /// field.
        /// </summary>
        private ClientConfigList m_oCCList = null;

        /// <summary>
        /// Persisted service state such as the last autoload, autofind and connection times. Every
        /// writer reloads the file first, sets one field and writes it back, so values changed on
        /// disk since the last read are kept.
        /// </summary>
        private BaseCampAppInfo m_oBCInfo = null;

        /// <summary>
        /// Local integration license. Its Licensed value decides whether the integration timer
        /// exists, and it is refreshed on each integration-update tick.
        /// </summary>
        private BaseCampIntegrationLicense m_oIntegrationLicx = null;

        /// <summary>
        /// Holds a reference to every DownloadRequested watcher for the life of the service.
        /// </summary>
        private List<FileSystemWatcher> m_oFileWatchers;

        private BaseCampAdvancedOptions m_oAdvOptions;

        /// <summary>
        /// Created at most once by StartBackgroundTaskPlugins and released by
        /// StopBackgroundTaskPlugins.
        /// </summary>
        private BaseCampBackgroundTaskManager m_oBackgroundTasks = null;

        /// <summary>
        /// Guards the null check and the creation in StartAutoloaderTimer, which both the startup
        /// path and the failure path can call.
        /// </summary>
        private object m_oStartAutoloaderTimerLocker = "locker";
        /// <summary>
        /// Guards EmailQueueRunning.
        /// </summary>
        private object m_Locker = "locker";

        /// <summary>
        /// Most recent autofind worker, kept so that OnStop can stop a file-system search in
        /// progress.
        /// </summary>
        private clsAutoFind m_oProcAF = null;

        /// <summary>
        /// Set from DevConfig SuppressColdStart. LoadDevConfig runs before StartColdStartTimer in
        /// OnStart, so the setting applies at start.
        /// </summary>
        private bool m_bSkipColdStart = false;

        private System.ComponentModel.IContainer components = null;

        #endregion

        #region Constructor

        /// <summary>
        /// Runs when the host builds the service. The error log is assigned first because the catch
        /// below writes to it. ServiceName is set after InitializeComponent, so the value set here
        /// replaces the designer's default.
        /// </summary>
        public MainService(BaseCampCommon.LogFile ErrorLog, string AppPath)
        {
            InitializeComponent();
            m_oErrorLog = ErrorLog;
            m_sAppPath = AppPath;

            try
            {
                // Resets the startup state and creates empty containers. The client list stays
                // empty until LoadConfigFiles runs in OnStart.
                m_bSuppressClientAutoloaderRun = false;
                m_bStartupEventsComplete = false;
                m_sWebServices = string.Empty;
                ServiceName = "MelviNia Base Camp";

                m_dLastCycleStart = DateTime.MinValue;
                m_oCCList = new ClientConfigList();

                m_oFileWatchers = new List<FileSystemWatcher>();

                m_oAdvOptions = new BaseCampAdvancedOptions();
            }
            catch (System.Exception ex)
            {
                m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                MainService.WriteRemoteError(ex);
            }
        }

        #endregion

        #region OnStart

        /// <summary>
        /// Called by the service control manager, and the order of steps matters. SetupLogFiles
        /// must run before anything writes to the logs, and GetInstallGuid before any web call.
        /// LoadConfigFiles must run before CreateFileWatchers and before StartDelayTimer, which
        /// reads StartupDelayMinutes. LoadDevConfig must run before the timers whose periods it can
        /// override.
        /// </summary>
        protected override void OnStart(string[] args)
        {
            try
            {
                // Set first so that ticks from the timers started below are not ignored.
                m_bRunTimer = true;

                // set folder security
                SharedFunctions.SetDirSecurity(m_sAppPath);

                SetupLogFiles();

                GetInstallGuid();

                WritePublishVersionInfo();

                // Loads the persisted state before any timer can read LastAutoload or LastAutoFind
                // from it.
                m_oBCInfo = new BaseCampAppInfo();
                m_oBCInfo.LoadFromConfig(m_sAppPath + "\\BaseCampInfo.enc");

                // Sets m_sIntegrationPath and the integration interval before the integration
                // timers are created.
                LoadIntegrationSettings();

                //load the client config list and the advanced options
                LoadConfigFiles();

                //if DevConfig contains an override for WebServices, then it is used instead of the default
                //and default cannot override it with config file setting, also, the WebServices property in
                //DevConfigwill not return a value if one is not there, so default can still be used
                LoadDevConfig();

                // Create File Watchers for all clients in the config file
                CreateFileWatchers();

                //start check for updates regardless of process start up order so that
                //can start using the cold start capability to speed up cold starts
                m_oTimerSelfUpdate = new System.Threading.Timer(new System.Threading.TimerCallback(ProcessSelfUpdateEvent), null,
                    MILLISECONDS_PER_SECOND * 10, m_lUpdaterTimerMS);

                // The cold-start timer fires at once and acts only once; see
                // ProcessColdStartEvents.
                StartColdStartTimer();

                // Startup checks begin after StartupDelayMinutes from the advanced options and
                // then repeat every 30 seconds.
                StartDelayTimer();

                // Writes the UpdatesAreReady marker if an earlier update run left a tray-only
                // update in the Updates folder.
                CheckForTrayUpdates();
            }
            catch (System.Exception ex)
            {
                m_oErrorLog.Write(ex);

                MainService.WriteRemoteError(ex);
            }
        }

        #endregion

        #region OnStop

        /// <summary>
        /// Stops scheduling by clearing m_bRunTimer and disposing timers. Timer.Dispose() does not
        /// wait for callbacks that are already running, so a job in progress finishes on its own
        /// thread.
        /// </summary>
        protected override void OnStop()
        {
            m_bRunTimer = false;

            if (m_oTimerAF != null)
            {
                m_oTimerAF.Dispose();
            }
            if (m_oTimerAL != null)
            {
                m_oTimerAL.Dispose();
                m_oTimerAL = null;
            }
            if (m_oTimerStartup != null)
            {
                m_oTimerStartup.Dispose();
            }
            if (m_oTimerRestart != null)
            {
                m_oTimerRestart.Dispose();
            }
            if (m_oTimerSelfUpdate != null)
            {
                m_oTimerSelfUpdate.Dispose();
            }
            if (m_oTimerIntegration != null) m_oTimerIntegration.Dispose();
            if (m_oTimerIntegrationUpdates != null) m_oTimerIntegrationUpdates.Dispose();
            if (m_oTimerEmailQueue != null) m_oTimerEmailQueue.Dispose();

            // Asks a running file-system search to stop. This reaches only the most recent
            // clsAutoFind.
            if (m_oProcAF != null) m_oProcAF.OnStop();

            // The plugin manager is stopped last and its reference cleared, so a later
            // StartBackgroundTaskPlugins would create a new one.
            StopBackgroundTaskPlugins();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Thread-safe wrapper around m_bEmailQueueRunning. The email queue case reads and writes
        /// the flag only through this property.
        /// </summary>
        private bool EmailQueueRunning
        {
            get
            {
                lock (m_Locker)
                {
                    return m_bEmailQueueRunning;
                }
            }
            set
            {
                lock (m_Locker)
                {
                    m_bEmailQueueRunning = value;
                }
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Reads the integration license and, only when it is licensed, the run interval for the
        /// integration timer. Without a license, m_iIntegrationTimerMS keeps its one-hour default.
        /// Failures are logged and leave the previous values in place.
        /// </summary>
        private void LoadIntegrationSettings()
        {
            try
            {
                m_sIntegrationPath = System.IO.Path.Combine(m_sAppPath, "Integration");

                m_oIntegrationLicx = new BaseCampIntegrationLicense();

                m_oIntegrationLicx.LoadFromConfig(System.IO.Path.Combine(m_sIntegrationPath, "IntegrationLicx.config.enc"));

                if (m_oIntegrationLicx.Licensed)
                {
                    BaseCampIntegrationSettings oIntSettings = new BaseCampIntegrationSettings();
                    oIntSettings.LoadFromConfig(System.IO.Path.Combine(m_sIntegrationPath, "Integration.config.enc"));

                    // RunInterval is used directly as a timer period, so it is in milliseconds.
                    m_iIntegrationTimerMS = oIntSettings.RunInterval;
                }
            }
            catch (System.Exception ex)
            {
                m_oErrorLog.Write(ex);

                MainService.WriteRemoteError(ex);
            }
        }

        /// <summary>
        /// Loads the client installs and the advanced options. Each install with no recorded
        /// version gets one read from the version file beside its executable, and the list is saved
        /// back once if any entry changed. Called at start, before each autoloader run, and after
        /// autofind changes the saved list, so it also picks up edits made to the files on disk.
        /// </summary>
        private void LoadConfigFiles()
        {
            try
            {
                string sClientConfigLoc = m_sAppPath + "\\ClientConfig.config.enc";
                // With no config file, LoadFromConfig is skipped and the list is left as it was.
                if (File.Exists(sClientConfigLoc))
                {
                    m_oCCList.LoadFromConfig(sClientConfigLoc);
                }

                bool bConfigChanged = false;
                foreach (ClientConfig Rec in m_oCCList)
                {
                    if (string.IsNullOrEmpty(Rec.Version))
                    {
                        string sVersion = string.Empty;
                        // Location is the full executable path, so the text before the last
                        // backslash is its folder. For example, a Location of
                        // C:\Clients\North\ParadigmPlus.exe reads
                        // C:\Clients\North\FENMERO_App.ver.
                        SharedFunctions.CheckVersion(Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\")) + "\\FENMERO_App.ver", ref sVersion);
                        Rec.Version = sVersion;
                        bConfigChanged = true;
                    }
                }
                if (bConfigChanged)
                {
                    // Written only when a version was filled in, so an unchanged list does not
                    // rewrite the encrypted file.
                    m_oCCList.WriteConfig(m_sAppPath + "\\ClientConfig.config.enc");
                }

                string sAdvOptFile = m_sAppPath + "\\BaseCampAdvancedOptions.xml";
                if (File.Exists(sAdvOptFile))
                {
                    // Advanced options are read only if the XML file exists; otherwise the
                    // defaults set in the constructor stay. The error log's email recipients
                    // follow the loaded options.
                    m_oAdvOptions.LoadFromConfig(sAdvOptFile, m_oErrorLog);
                    m_oErrorLog.EmailAddresses = m_oAdvOptions.EmailAddressesToSendError;
                }
            }
            catch (System.Exception ex)
            {
                m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                MainService.WriteRemoteError(ex);
            }

        }

        /// <summary>
        /// Switches to the built-in web service address when it answers and DevConfig has not fixed
        /// an address. If it does not answer, m_sWebServices keeps its current value, which is
        /// empty before any success. Called at the start of each startup tick and each self-update
        /// tick.
        /// </summary>
        private void BasecampSpecificURLWebServicesOverride()
        {
            try
            {
                if (!m_bWebServicesOverriddenByDevConfig)
                {
                    if (DataAccess.IsAlive(@"http://services.example/BaseCampWebServices/BaseCampServices.asmx") == ReturnCodes.Success)
                        m_sWebServices = @"http://services.example/BaseCampWebServices/BaseCampServices.asmx";
                }
            }
            catch (System.Exception ex)
            {
                m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                MainService.WriteRemoteError(ex);
            }
        }

        /// <summary>
        /// Creates the ServiceLogs and ServiceTemp folders and opens the five log files. Folder
        /// security is applied only when a folder is newly created. All errors are swallowed here.
        /// </summary>
        private void SetupLogFiles()
        {
            try
            {
                // Create the folder to hold logs and assign path to our member variable
                m_sLogPath = System.IO.Path.Combine(m_sAppPath, "ServiceLogs");
                if (!Directory.Exists(m_sLogPath))
                {
                    Directory.CreateDirectory(m_sLogPath);
                    SharedFunctions.SetDirSecurity(m_sLogPath);
                }

                //create temp folder for files in transit
                m_sTempPath = m_sAppPath + "\\ServiceTemp";
                if (!Directory.Exists(m_sTempPath))
                {
                    Directory.CreateDirectory(m_sTempPath);
                    SharedFunctions.SetDirSecurity(m_sAppPath + "\\ServiceTemp");
                }

                // Create Base Camp specific log files
                m_oPTSLog = new LogFile(m_sLogPath + "\\history.log");
                m_oRecentLog = new LogFile(m_sLogPath + "\\recent.log");
                try
                {
                    // recent.log gets its own file security, and a failure there is ignored so
                    // that the remaining logs are still opened.
                    SharedFunctions.SetFileSecurity(m_sLogPath + "\\recent.log");
                }
                catch
                {
                }

                m_oUpdaterLog = new LogFile(m_sLogPath + "\\updater.log");
                m_oDebugLog = new LogFile(m_sLogPath + "\\debug.log");
            }
            catch
            {
                //do not write to error log here, because it throws an unhandled error when it tries, since the log is
                //either not initialized yet or can't be found when this method is called
            }
        }

        /// <summary>
        /// Skipped when DevConfig set SuppressColdStart.
        /// </summary>
        private void StartColdStartTimer()
        {
            try
            {
                if (!m_bSkipColdStart)
                {
                    // Started once the field holds it: its first tick disposes the timer through the field.
                    m_oTimerColdStart = new System.Threading.Timer(new System.Threading.TimerCallback(ProcessColdStartEvents),
                                                                   null, System.Threading.Timeout.Infinite, MILLISECONDS_PER_SECOND * 10);
                    m_oTimerColdStart.Change(0, MILLISECONDS_PER_SECOND * 10);
                }
            }
            catch (System.Exception ex)
            {
                m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                MainService.WriteRemoteError(ex);
            }
        }

        /// <summary>
        /// The first startup check comes StartupDelayMinutes after start; for example, a delay of 2
        /// minutes gives a due time of 120,000 ms. Checks then repeat every 30 seconds until
        /// ProcessStartupEvents disposes this timer.
        /// </summary>
        private void StartDelayTimer()
        {
            try
            {
                m_oTimerStartup = new System.Threading.Timer(new System.Threading.TimerCallback(ProcessStartupEvents), null,
                    m_oAdvOptions.StartupDelayMinutes * MILLISECONDS_PER_MINUTE, MILLISECONDS_PER_SECOND * 30);
            }
            catch (System.Exception ex)
            {
                m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                MainService.WriteRemoteError(ex);
            }
        }

        /// <summary>
        /// Starts the recurring job timers after a successful startup check. The integration,
        /// integration-update, restart and performance timers fire at once (due time 0), and
        /// autofind waits 2 seconds. Autofind ticks at most every five minutes: with the one-hour
        /// default, min(300,000, 3,600,000) = 300,000 ms. The check-connected timer is created
        /// stopped and is only armed by a later failure.
        /// </summary>
        private void StartProcessTimers()
        {
            try
            {
                StartAutoloaderTimer();

                if (!(m_oAdvOptions.DisableAutoFindProcess))
                {
                    m_oTimerAF = new System.Threading.Timer(new System.Threading.TimerCallback(ProcessTimerEvent), TimerObjects.AutoFind,
                        MILLISECONDS_PER_SECOND * 2, Math.Min(MILLISECONDS_PER_MINUTE * 5, m_iAutoFindMS));
                }

                // The integration timer needs both the option enabled and a license. The
                // IntegrationUpdates tick can create it later when a license appears.
                if (!m_oAdvOptions.DisableIntegrationProcess && m_oIntegrationLicx.Licensed)
                {
                    m_oTimerIntegration = new System.Threading.Timer(new System.Threading.TimerCallback(ProcessTimerEvent), TimerObjects.Integration, 0, m_iIntegrationTimerMS);
                }

                // Always created, so license changes are picked up even when integration starts
                // out disabled or unlicensed.
                m_oTimerIntegrationUpdates = new System.Threading.Timer(new System.Threading.TimerCallback(ProcessTimerEvent), TimerObjects.IntegrationUpdates, 0, m_iIntegrationUpdatesTimerMS);

                // The restart and repair flag files are polled every 10 seconds by default.
                m_oTimerRestart = new System.Threading.Timer(new System.Threading.TimerCallback(ProcessTimerEvent), TimerObjects.Restart,
                        0, m_iRestartMS);

                if (!(m_oAdvOptions.DisablePerformanceProcess))
                {
                    m_oTimerPerformanceData = new System.Threading.Timer(new System.Threading.TimerCallback(ProcessTimerEvent), TimerObjects.PerformanceData,
                        0, m_iPerformanceDataMS);
                }

                // Use routine timer events handler but do not start the timer until it gets called again by the on failures timer
                m_oTimerCheckConnected = new System.Threading.Timer(new System.Threading.TimerCallback(CheckConnected), null, -1, -1);
            }
            catch (System.Exception ex)
            {
                m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                MainService.WriteRemoteError(ex);
            }
        }

        /// <summary>
        /// Creates the autoloader timer only once; the lock and the null check keep two callers
        /// from both creating one. Ticks come at most every 30 minutes: with the 3-hour default,
        /// min(1,800,000, 10,800,000) = 1,800,000 ms. ProcessTimerEvent decides whether a given
        /// tick actually runs.
        /// </summary>
        private void StartAutoloaderTimer()
        {
            lock (m_oStartAutoloaderTimerLocker)
            {
                if (!(m_oAdvOptions.DisableAutoloaderProcess) && m_oTimerAL == null)
                {
                    m_oTimerAL = new System.Threading.Timer(new System.Threading.TimerCallback(ProcessTimerEvent), TimerObjects.Autoloader,
                        0, Math.Min(MILLISECONDS_PER_HOUR / 2, m_lAutoloaderTimerMS));
                }
            }
        }

        /// <summary>
        /// Runs the self-updater unless it is suppressed or an autoloader or update already holds
        /// the shared slot. clsUpdater.Run catches its own errors, so the flag is cleared after Run
        /// even when the update fails.
        /// </summary>
        private void UpdateBaseCamp()
        {
            bool bUseNewer = false;
            if (!m_bSuppressAutoUpdate)
            {
                if (TryLockInstensiveProcess(TryRunCases.Updater))
                {
                    //check for newer updates from the web services
                    clsUpdater Updater = new clsUpdater(m_oPTSLog, m_oRecentLog, m_oErrorLog, m_oUpdaterLog, m_oDebugLog,
                                                        m_sAppPath, m_sWebServices, m_gInstallGuid);
                    bUseNewer = Updater.Run();
                    m_bUpdaterRunning = false;
                }
            }
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Acts only once, because the timer is disposed on the first tick. For each configured
        /// install with a stored user name and password whose version file passes
        /// CheckColdStartVersion, it launches the client with the CS argument at below-normal
        /// priority. It waits for each client to exit before moving to the next, so installs are
        /// warmed one at a time and this callback runs as long as the clients take.
        /// </summary>
        private void ProcessColdStartEvents(object obj)
        {
            try
            {
                m_oTimerColdStart.Dispose();

                // Iterates m_oCCList.Clone() rather than the shared list, which other threads
                // reload.
                ClientConfigList oConfigClone = m_oCCList.Clone();
                foreach (ClientConfig Rec in oConfigClone)
                {
                    string sVersion = string.Empty;
                    string sWorkingDir = Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\"));
                    if (!string.IsNullOrEmpty(Rec.UserName) && !string.IsNullOrEmpty(Rec.Password)
                        && SharedFunctions.CheckColdStartVersion(sWorkingDir + "\\FENMERO_App.ver", ref sVersion))
                    {
                        FENMEROLaunchProcessParams oLaunchParams = new FENMEROLaunchProcessParams();
                        oLaunchParams.IncludeProcessInResults = true;
                        oLaunchParams.TargetApp = FENMEROProcess.Application.Braberen;
                        oLaunchParams.LocationOfExecutable = sWorkingDir;
                        oLaunchParams.UserName = Rec.UserName;
                        oLaunchParams.Password = Rec.Password;
                        oLaunchParams.AdditionalParamaters.Add("CS");

                        FENMEROLaunchProcessResult oLaunchResults = FENMEROProcess.Launch(oLaunchParams);

                        using (Process oProcess = oLaunchResults.Process)
                        {
                            //Set the priority as low as possible
                            if (!oProcess.HasExited) oProcess.PriorityClass = ProcessPriorityClass.BelowNormal;

                            // Waits with no overall limit; the one-minute slices only split the
                            // wait into pieces.
                            while (!oProcess.WaitForExit(MILLISECONDS_PER_MINUTE))
                            {

                            }
                            int iReturnCode = oProcess.ExitCode;
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                MainService.WriteRemoteError(ex);
            }

        }

        /// <summary>
        /// Startup tick, every 30 seconds after the initial delay. The address is probed and
        /// DevConfig re-read on every tick, before m_bRunTimer is checked. On a successful
        /// check-in, it ends the startup timer, records the connection time, runs the self-updater
        /// once, marks startup complete and starts the job timers. On a failure, it may start only
        /// the autoloader timer, and it counts the attempt.
        /// </summary>
        private void ProcessStartupEvents(object obj)
        {
            bool bUseNewer = false;

            BasecampSpecificURLWebServicesOverride();
            //if DevConfig contains an override for WebServices, then it is used instead of the default
            //and default cannot override it with config file setting, also, the WebServices property in
            //DevConfigwill not return a value if one is not there, so default can still be used
            LoadDevConfig();

            try
            {
                if (m_bRunTimer)
                {
                    if (CheckIsAlive())
                    {
                        //only one startup iteration
                        m_oTimerStartup.Dispose();

                        //write last connected to continue heartbeat during offline touchpoints
                        m_oBCInfo.LoadFromConfig(m_sAppPath + "\\BaseCampInfo.enc");
                        // LastFENMEROConnection is written after a fresh load, so other fields
                        // changed on disk are preserved.
                        m_oBCInfo.LastFENMEROConnection = DateTime.Now;
                        m_oBCInfo.WriteConfig(m_sAppPath + "\\BaseCampInfo.enc");

                        //4. Check to see if Base Camp and its Client Autoloaders need updates
                        if (!m_bSuppressAutoUpdate)
                        {
                            // The Updater slot may be busy, for example while a self-update tick
                            // is running; the update is then skipped this time.
                            if (TryLockInstensiveProcess(TryRunCases.Updater))
                            {
                                //check for newer updates from the web services
                                clsUpdater Updater = new clsUpdater(m_oPTSLog, m_oRecentLog, m_oErrorLog, m_oUpdaterLog, m_oDebugLog,
                                                                    m_sAppPath, m_sWebServices, m_gInstallGuid);
                                bUseNewer = Updater.Run();
                                m_bUpdaterRunning = false;
                            }
                        }

                        // Startup must be marked complete before StartProcessTimers, because those
                        // timers fire at once and their handlers check this flag.
                        m_bStartupEventsComplete = true;
                        StartProcessTimers();

                    }
                    else
                    {
                        //start autoloaders so that can at least back up current databases
                        if (m_oAdvOptions.RunAutoloaderEvenIfWebServicesDown)
                        {
                            // The same option also passes the handler's startup-complete check, so
                            // autoloads can run while the web service stays unreachable.
                            StartAutoloaderTimer();
                        }

                        // After ten failures at 30 seconds each, the startup timer stops and
                        // CannotConnectToServer is logged under a client record named Base Camp.
                        // The check-connected timer then starts polling. StartProcessTimers is not
                        // called on this path; CheckConnected starts the restarter once the web
                        // service answers again.
                        m_iStartupAttemptNumber++;

                        //stop trying after 10 iterations (5 minutes)
                        if (m_iStartupAttemptNumber >= 10)
                        {
                            //stop trying
                            m_oTimerStartup.Dispose();

                            //write to TP /Recent
                            ClientConfig clientConfig = new ClientConfig();
                            clientConfig.ClientName = "Base Camp";
                            clientConfig.UserName = "Base Camp";
                            clientConfig.Location = "Base Camp";
                            m_oPTSLog.Write(AutoloaderExitCodes.CannotConnectToServer, clientConfig);
                            m_oRecentLog.Write(AutoloaderExitCodes.CannotConnectToServer, clientConfig);

                            //change to check for connection
                            if (m_oTimerCheckConnected == null) m_oTimerCheckConnected = new System.Threading.Timer(new System.Threading.TimerCallback(CheckConnected), null, -1, -1);
                            // Starts polling at once, then every m_iCheckConnectedMS (15 minutes
                            // by default).
                            m_oTimerCheckConnected.Change(0, m_iCheckConnectedMS);

                            m_bStartupEventsComplete = true;
                        }
                    }
                }

                // Both calls run on every startup tick. The plugin manager is created only once,
                // but StartEmailQueue replaces the email timer each time, so every tick also
                // triggers an immediate queue run until the startup timer is disposed.
                StartBackgroundTaskPlugins();

                StartEmailQueue();
            }
            catch (System.Exception ex)
            {
                m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                MainService.WriteRemoteError(ex);
            }

        }

        /// <summary>
        /// Replaces any existing email timer with one that fires at once and then every
        /// m_iEmailQueueTimerMS.
        /// </summary>
        private void StartEmailQueue()
        {
            if (m_oTimerEmailQueue != null) m_oTimerEmailQueue.Dispose();
            m_oTimerEmailQueue = new System.Threading.Timer(new System.Threading.TimerCallback(ProcessTimerEvent), TimerObjects.EmailQueue, 0, m_iEmailQueueTimerMS);
        }

        /// <summary>
        /// Starts plugins only when the advanced options name a configuration and no manager exists
        /// yet, so repeated calls start them only once.
        /// </summary>
        private void StartBackgroundTaskPlugins()
        {
            if (!String.IsNullOrEmpty(m_oAdvOptions.BackgroundTaskConfiguration))
            {
                if (m_oBackgroundTasks == null)
                {
                    m_oBackgroundTasks = new BaseCampBackgroundTaskManager(m_oDebugLog, m_oErrorLog, m_oAdvOptions.BackgroundTaskConfiguration);
                    m_oBackgroundTasks.Start();
                }
            }
        }

        private void StopBackgroundTaskPlugins()
        {
            if (m_oBackgroundTasks != null)
            {
                m_oBackgroundTasks.Stop();
                m_oBackgroundTasks.Dispose();
                m_oBackgroundTasks = null;
            }
        }

        /// <summary>
        /// Self-update tick: probes the built-in address first so that a reachable default is used,
        /// then runs UpdateBaseCamp.
        /// </summary>
        private void ProcessSelfUpdateEvent(object obj)
        {
            BasecampSpecificURLWebServicesOverride();

            //this timer is not reset to trigger again until the next RunInterval, once it is started from the Start method.
            UpdateBaseCamp();
        }

        /// <summary>
        /// Shared callback for the job timers; the state object is the TimerObjects tag given when
        /// the timer was created. Each case has its own reentrancy guard, because a tick can arrive
        /// while the previous run is still going. Any exception that escapes a case is logged here,
        /// since an unhandled exception on a timer thread would end the process.
        /// </summary>
        private void ProcessTimerEvent(object obj)
        {
            try
            {
                if (m_bRunTimer)
                {
                    switch ((TimerObjects)obj)
                    {
                        case TimerObjects.Autoloader:
                            // Autoloader tick: it runs only inside the configured daily window,
                            // and only after startup or when the option allows running while the
                            // web service is down.
                            DateTime dtNow = DateTime.Now;
                            if (TimeIsWithinRange(dtNow, m_oAdvOptions.AutoloaderStartTime, m_oAdvOptions.AutoloaderEndTime)
                                && (m_bStartupEventsComplete || m_oAdvOptions.RunAutoloaderEvenIfWebServicesDown))
                            {
                                // With RunAutoloaderEvenIfWebServicesDown set, the liveness check
                                // is skipped, so the connection time is written even with no
                                // connection.
                                if (m_oAdvOptions.RunAutoloaderEvenIfWebServicesDown || CheckIsAlive())
                                {
                                    //write last connected to continue heartbeat during offline touchpoints
                                    m_oBCInfo.LoadFromConfig(m_sAppPath + "\\BaseCampInfo.enc");
                                    m_oBCInfo.LastFENMEROConnection = DateTime.Now;
                                    m_oBCInfo.WriteConfig(m_sAppPath + "\\BaseCampInfo.enc");

                                    bool bContinue = false;
                                    // Calendar scheduling: with LastAutoload at 01:00 and
                                    // AutoloaderFrequencyHours of 24, ticks run from 01:00 the
                                    // next day onward. A DevConfig TicksAutoloader override
                                    // bypasses this check and runs on every tick.
                                    if (!m_bOverriddenAutoloaderTimerMS)
                                    {
                                        if (dtNow >= m_oBCInfo.LastAutoload.AddHours(m_oAdvOptions.AutoloaderFrequencyHours))
                                        {
                                            bContinue = true;
                                        }
                                    }
                                    else
                                    {
                                        bContinue = true;
                                    }

                                    if (bContinue)
                                    {
                                        if (TryLockInstensiveProcess(TryRunCases.Autoloader))
                                        {
                                            try
                                            {
                                                // Reloads clients and options from disk so this run
                                                // uses any changes made since start.
                                                LoadConfigFiles();

                                                //5. process autoloaders
                                                clsProcessAutoloaders oProcAL = new clsProcessAutoloaders(m_oErrorLog, m_oPTSLog,
                                                    m_oDebugLog, m_oRecentLog, m_sAppPath, m_oUpdaterLog, m_sWebServices, m_oCCList.Clone(),
                                                    m_bSuppressClientAutoloaderRun, false, m_oAdvOptions, m_bSuppressParadigmSync);
                                                // Processes every install synchronously on this
                                                // timer thread; clsProcessAutoloaders.Run catches
                                                // its own errors.
                                                oProcAL.Run();

                                                //write last autoloader run
                                                m_oBCInfo.LoadFromConfig(m_sAppPath + "\\BaseCampInfo.enc");
                                                m_oBCInfo.LastAutoload = DateTime.Now;
                                                m_oBCInfo.WriteConfig(m_sAppPath + "\\BaseCampInfo.enc");

                                                m_bAutoloaderRunning = false;
                                            }
                                            catch (System.Exception ex)
                                            {
                                                m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                                                MainService.WriteRemoteError(ex);

                                                m_bAutoloaderRunning = false;
                                            }
                                        }
                                    }
                                }
                                else
                                {
                                    //7. if CannotAccessWebService then switch to time-check mode to attempt to connect again	

                                    m_oTimerCheckConnected.Change(0, m_iCheckConnectedMS);
                                }
                            }
                            break;
                        case TimerObjects.AutoFind:
                            // Autofind keeps its own guard inside DoTickAutoFind.
                            DoTickAutoFind();
                            break;
                        case TimerObjects.Restart:
                            // Restart/repair tick. clsRestart starts the restarter when a
                            // RestartService flag file exists, and clsRepair deletes a
                            // RepairBaseCamp flag and starts the safety-net tool. The running flag
                            // is cleared on both the success path and the error path.
                            if (!m_bRestartRunning)
                            {
                                try
                                {
                                    m_bRestartRunning = true;

                                    //8. check for need to restart service and execute if so
                                    clsRestart oBaseCampRestart = new clsRestart(m_oErrorLog, m_oDebugLog, m_sAppPath);
                                    oBaseCampRestart.Run();

                                    //9. check for need to repair service and execute if so
                                    clsRepair oBaseCampRepair = new clsRepair(m_oErrorLog, m_oDebugLog, m_sAppPath);
                                    oBaseCampRepair.Run();

                                    m_bRestartRunning = false;
                                }
                                catch (System.Exception ex)
                                {
                                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                                    MainService.WriteRemoteError(ex);

                                    m_bRestartRunning = false;
                                }
                            }
                            break;
                        case TimerObjects.PerformanceData:
                            // Performance data is collected only after startup, one run at a time,
                            // and only when the web service answers. A busy or offline tick is
                            // skipped until the next period.
                            if (m_bStartupEventsComplete)
                            {
                                if (!m_bPerformanceDataRunning)
                                {
                                    if (CheckIsAlive())
                                    {
                                        try
                                        {
                                            //10. start performance data thread to gather info and submit when able
                                            m_bPerformanceDataRunning = true;

                                            clsPerformanceData oProcPerfData = new clsPerformanceData(m_oErrorLog, m_oPTSLog,
                                                m_oDebugLog, m_sAppPath, m_gInstallGuid, m_oCCList.Clone(), m_sWebServices,
                                                m_oBCInfo);

                                            oProcPerfData.Run();

                                            m_bPerformanceDataRunning = false;
                                        }
                                        catch (System.Exception ex)
                                        {
                                            m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                                            MainService.WriteRemoteError(ex);

                                            m_bPerformanceDataRunning = false;
                                        }
                                    }
                                }
                            }
                            break;
                        case TimerObjects.Integration:
                            // Integration tick: if the pair slot is free, it runs the framework
                            // and waits for it to exit, and the finally clears the flag so a
                            // failed run does not block later ticks. If the slot is busy,
                            // VerifyIntegrationHeartbeat checks the framework's heartbeat file
                            // instead.
                            if (m_bStartupEventsComplete)
                            {
                                if (TryLockInstensiveProcess(TryRunCases.Integration))
                                {
                                    try
                                    {
                                        clsProcessIntegrations oIntegration = new clsProcessIntegrations(m_sAppPath, m_oErrorLog);
                                        oIntegration.Run();
                                    }
                                    catch (System.Exception ex)
                                    {
                                        m_oErrorLog.Write(ex);

                                        MainService.WriteRemoteError(ex);
                                    }
                                    finally
                                    {
                                        m_bIntegrationRunning = false;
                                    }
                                }
                                else
                                {
                                    VerifyIntegrationHeartbeat();
                                }
                            }
                            break;
                        case TimerObjects.IntegrationUpdates:
                            if (m_bStartupEventsComplete)
                            {
                                // This break leaves the switch, skipping the tick while the other
                                // integration job holds the slot.
                                if (!TryLockInstensiveProcess(TryRunCases.IntegrationUpdates)) break;

                                try
                                {
                                    if (!m_bSuppressIntegrationUpdate)
                                    {
                                        clsIntegrationUpdater oUpdater = new clsIntegrationUpdater(m_oErrorLog, m_oUpdaterLog, m_sAppPath, m_sWebServices, m_gInstallGuid);
                                        oUpdater.Run();
                                    }

                                    // The license is re-read after the updater, which may have
                                    // rewritten it. The integration timer is then created,
                                    // re-timed or disposed to match.
                                    m_oIntegrationLicx.LoadFromConfig(System.IO.Path.Combine(m_sIntegrationPath, "IntegrationLicx.config.enc"));
                                    if (m_oIntegrationLicx.Licensed)
                                    {
                                        BaseCampIntegrationSettings oIntSettings = new BaseCampIntegrationSettings();
                                        oIntSettings.LoadFromConfig(System.IO.Path.Combine(m_sIntegrationPath, "Integration.config.enc"));

                                        if (m_oTimerIntegration == null)
                                        {
                                            m_oTimerIntegration = new System.Threading.Timer(new System.Threading.TimerCallback(ProcessTimerEvent), TimerObjects.Integration, 0, oIntSettings.RunInterval);
                                        }
                                        else
                                        {
                                            // Change(0, ...) also fires an immediate run at the
                                            // new interval; an unchanged interval leaves the timer
                                            // alone.
                                            if (oIntSettings.RunInterval != m_iIntegrationTimerMS)
                                            {
                                                m_oTimerIntegration.Change(0, oIntSettings.RunInterval);
                                            }
                                        }

                                        m_iIntegrationTimerMS = oIntSettings.RunInterval;
                                    }
                                    else
                                    {
                                        if (m_oTimerIntegration != null)
                                        {
                                            m_oTimerIntegration.Dispose();
                                            m_oTimerIntegration = null;
                                        }
                                    }
                                }
                                catch (System.Exception ex)
                                {
                                    m_oErrorLog.Write(ex);

                                    MainService.WriteRemoteError(ex);
                                }
                                finally
                                {
                                    m_bIntegrationUpdatesRunning = false;
                                }
                            }
                            break;
                        case TimerObjects.EmailQueue:
                            // Email tick: the queue is processed only when the web service answers
                            // and no run is already in progress.
                            try
                            {
                                if (CheckIsAlive())
                                {
                                    if (!EmailQueueRunning)
                                    {
                                        EmailQueueRunning = true;

                                        // Each run builds a new queue over the install folder with
                                        // the configured maximum number of send attempts.
                                        EmailQueue queue = new EmailQueue(m_sAppPath, m_oAdvOptions.EmailQueueMaxSendAttempts, m_gInstallGuid);

                                        queue.ProcessQueue();
                                    }
                                }
                            }
                            catch (System.Exception ex)
                            {
                                m_oErrorLog.Write(ex);

                                MainService.WriteRemoteError(ex);
                            }
                            finally
                            {
                                EmailQueueRunning = false;
                            }
                            break;
                    }
                }
            }
            catch (System.Exception ex)
            {
                m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                MainService.WriteRemoteError(ex);
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Autofind tick, at most every five minutes, that does nothing until startup has
        /// completed. It first gathers the executables of running client processes, if enabled,
        /// then decides whether a full file-system search is due. If a full search finished or
        /// running processes were found, the results are merged into the saved client list and the
        /// list is reloaded. It also logs an AutoFind reminder to recent.log, at most about once
        /// per interval, when an active install lacks a user name or password.
        /// </summary>
        private void DoTickAutoFind()
        {
            if (m_bStartupEventsComplete)
            {
                if (!m_bAutoFindRunning)
                {
                    m_bAutoFindRunning = true;
                    try
                    {
                        List<string> oExecutableLocations = new List<string>();
                        if (m_oAdvOptions.EnableAutoSearchRunningProcesses)
                        {
                            // Running processes are checked on every tick, independent of the
                            // disk-search schedule below.
                            FindRunningClientProcessExecutables("PARADIGMPLUS", oExecutableLocations, m_bSuppressAutoFindRunningProcessesByName, m_bSuppressAutoFindRunningProcessesWMI);
                        }

                        bool bShowBalloonMessage = false;
                        bool bFullScanCompleted = false;
                        if (!m_bSuppressAutoFindFileSystem && m_oAdvOptions.EnableAutoSearchFileSystem)
                        {
                            DateTime dtNow = DateTime.Now;

                            // Truncates to whole seconds, matching the precision of the start time
                            // built below.
                            dtNow = new DateTime(dtNow.Year, dtNow.Month, dtNow.Day, dtNow.Hour, dtNow.Minute, dtNow.Second);

                            DateTime dtLastAutoFind = m_oBCInfo.LastAutoFind;

                            if (m_dtLastAutoSearchFileSystem == DateTime.MinValue)
                            {
                                m_dtLastAutoSearchFileSystem = dtLastAutoFind;
                            }

                            bool bContinue = false;
                            // MinValue means no search has ever been recorded, so one runs now
                            // regardless of the start time.
                            if (dtLastAutoFind == DateTime.MinValue)
                            {
                                bContinue = true;
                            }
                            else
                            {
                                DateTime dtToRunNext;
                                // Next due time: with a DevConfig override it is LastAutoFind plus
                                // m_iAutoFindMS; otherwise it is LastAutoFind plus
                                // AutoSearchFrequencyDays.
                                if (m_bOverriddenAutoFindFileSystemMS)
                                    dtToRunNext = dtLastAutoFind.AddMilliseconds(m_iAutoFindMS);
                                else
                                    dtToRunNext = dtLastAutoFind.AddDays(m_oAdvOptions.AutoSearchFrequencyDays);

                                if (dtNow > dtToRunNext)
                                {
                                    if (m_bOverriddenAutoFindFileSystemMS)
                                    {
                                        bContinue = true;
                                    }
                                    else
                                    {
                                        // Calendar mode also needs today's clock to have reached
                                        // AutoSearchStartTime, with no search earlier today. For
                                        // example, with a 7-day frequency, a last search on day 1
                                        // at 10:00 and a 02:00 start time, a tick on day 8 at
                                        // 09:00 is still before the due time. A tick on day 8 at
                                        // 10:01 is past it, after 02:00 and the first that day, so
                                        // it runs.
                                        if (dtNow >= new DateTime(dtNow.Year, dtNow.Month, dtNow.Day, m_oAdvOptions.AutoSearchStartTime.Hour, m_oAdvOptions.AutoSearchStartTime.Minute, m_oAdvOptions.AutoSearchStartTime.Second))
                                        {
                                            if (m_dtLastAutoSearchFileSystem == DateTime.MinValue || new DateTime(m_dtLastAutoSearchFileSystem.Year, m_dtLastAutoSearchFileSystem.Month, m_dtLastAutoSearchFileSystem.Day) != new DateTime(dtNow.Year, dtNow.Month, dtNow.Day))
                                            {
                                                bContinue = true;
                                            }
                                        }
                                    }
                                }
                            }

                            //1. auto schedule runs the target
                            if (bContinue)
                            {
                                // The search blocks this timer thread until it ends. m_oProcAF is
                                // assigned before Run so that OnStop can reach the running search.
                                try
                                {
                                    // Create the autoscan class...
                                    m_oProcAF = new clsAutoFind(m_oErrorLog, m_oRecentLog, m_oDebugLog, m_sAppPath, m_oBCInfo, oExecutableLocations);

                                    // Invoke the autofind thread...
                                    m_oProcAF.Run(out bFullScanCompleted);

                                    //8. updating base camp info
                                    DateTime dt = DateTime.Now;

                                    // LastAutoFind is stamped after any search that returns
                                    // without an exception.
                                    m_oBCInfo.LoadFromConfig(m_sAppPath + "\\BaseCampInfo.enc");
                                    m_oBCInfo.LastAutoFind = dt;
                                    m_oBCInfo.WriteConfig(m_sAppPath + "\\BaseCampInfo.enc");

                                    m_dtLastAutoSearchFileSystem = dt;

                                    bShowBalloonMessage = true;
                                }
                                catch (System.Exception ex)
                                {
                                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                                    MainService.WriteRemoteError(ex);
                                }
                            }
                        }

                        // A completed full scan is passed to the merge with IsFullSearch set, even
                        // when its result list is empty. Otherwise the merge runs only when
                        // running processes were found.
                        if (bFullScanCompleted || oExecutableLocations.Count > 0)
                        {
                            if (ProcessFoundInstalls(oExecutableLocations, m_sAppPath, bFullScanCompleted)) //we need to reload old list from file anyway
                            {
                                //reload client config file
                                LoadConfigFiles();
                            }
                        }

                        // When disk search is enabled, this replaces the flag. The reminder is due
                        // once more than max(AutoSearchFrequencyDays, 1) days have passed since
                        // m_dtLastAutoSearchBalloonMessage, so a frequency of 0 still needs one
                        // day.
                        if (!m_bSuppressAutoFindFileSystem && m_oAdvOptions.EnableAutoSearchFileSystem)
                        {
                            bShowBalloonMessage = (DateTime.Now > m_dtLastAutoSearchBalloonMessage.AddDays(Math.Max(m_oAdvOptions.AutoSearchFrequencyDays, 1)));
                        }
                        if (bShowBalloonMessage)
                        {
                            // One reminder is enough, so the loop stops at the first active
                            // install that is missing credentials.
                            foreach (ClientConfig Rec in m_oCCList)
                            {
                                if (!Rec.IsRemoved)
                                {
                                    if (String.IsNullOrEmpty(Rec.UserName) || String.IsNullOrEmpty(Rec.Password))
                                    {
                                        m_oRecentLog.Write("AutoFind");
                                        break;
                                    }
                                }
                            }
                        }
                    }
                    finally
                    {
                        // Clean up...
                        m_bAutoFindRunning = false;
                    }
                }
            }
        }

        /// <summary>
        /// Adds to ExecutableLocationList the local paths of running processes whose executable is
        /// named SearchForExeNoExtension.EXE. Unless suppressed, two sources are tried: the process
        /// list by name, reading each MainModule, and a WMI query of every process's
        /// ExecutablePath. UNC paths are skipped, names match case-insensitively, and a path
        /// already in the list is not added again. A failure to list processes leaves that source
        /// empty.
        /// </summary>
        internal static void FindRunningClientProcessExecutables(string SearchForExeNoExtension, List<string> ExecutableLocationList, bool SuppressFindByName, bool SuppressFindByWMI)
        {
            if (!SuppressFindByName)
            {
                Process[] aoProcs = null;
                try
                {
                    // GetProcessesByName takes the name without its extension, for example
                    // PARADIGMPLUS.
                    aoProcs = Process.GetProcessesByName(SearchForExeNoExtension);
                }
                catch
                {
                }

                if (aoProcs != null)
                {
                    foreach (Process oProc in aoProcs)
                    {
                        string sFileName = string.Empty;

                        try
                        {
                            // Reading MainModule can throw for a process the service cannot
                            // inspect; that process is then skipped.
                            string sActualFile = oProc.MainModule.FileName;
                            Uri oFile = new Uri(sActualFile);
                            if (!oFile.IsUnc)
                                sFileName = sActualFile;
                        }
                        catch
                        {
                        }

                        // The leading backslash keeps a name such as XPARADIGMPLUS.EXE from
                        // matching.
                        if (!string.IsNullOrEmpty(sFileName) && sFileName.EndsWith(@"\" + SearchForExeNoExtension + ".EXE", StringComparison.OrdinalIgnoreCase))
                        {
                            bool bFound = false;

                            foreach (string sLoopFileName in ExecutableLocationList)
                            {
                                if (sLoopFileName.Equals(sFileName, StringComparison.OrdinalIgnoreCase))
                                {
                                    bFound = true;
                                    break;
                                }
                            }

                            if (!bFound)
                            {
                                ExecutableLocationList.Add(sFileName);
                            }
                        }
                    }
                }
            }

            if (!SuppressFindByWMI)
            {
                ManagementObjectCollection ManagementProcesses = null;
                try
                {
                    // Win32_Process returns every process, so this source can find executables
                    // that the by-name lookup could not read. A null ExecutablePath becomes an
                    // empty string and is skipped.
                    ManagementObjectSearcher WMISearcher =
                        new ManagementObjectSearcher("SELECT ExecutablePath FROM Win32_Process");
                    ManagementProcesses = WMISearcher.Get();
                }
                catch
                {
                }

                if (ManagementProcesses != null)
                {
                    foreach (ManagementObject WMIProcess in ManagementProcesses)
                    {
                        object oValue1 = WMIProcess.Properties["ExecutablePath"].Value;
                        string sProcessFileName = (oValue1 == null) ? string.Empty : oValue1.ToString();
                        if (!string.IsNullOrEmpty(sProcessFileName))
                        {
                            Uri oFile = new Uri(sProcessFileName);
                            if (!oFile.IsUnc)
                            {
                                if (sProcessFileName.EndsWith(@"\" + SearchForExeNoExtension + ".EXE", StringComparison.OrdinalIgnoreCase))
                                {
                                    bool bFound = false;

                                    foreach (string sLoopFileName in ExecutableLocationList)
                                    {
                                        if (sLoopFileName.Equals(sProcessFileName, StringComparison.OrdinalIgnoreCase))
                                        {
                                            bFound = true;
                                            break;
                                        }
                                    }

                                    if (!bFound)
                                    {
                                        ExecutableLocationList.Add(sProcessFileName);
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Process the found installs
        /// </summary>
        /// <param name="FilePaths"></param>
        /// <returns>Flag of whether config on disk was updated with new ClientConfigList</returns>
        public static bool ProcessFoundInstalls(IEnumerable<string> FilePaths, string BaseCampAppPath, bool IsFullSearch)
        {
            // Read CC file
            ClientConfigList oCCListExisting;

            // Create object from located PTS EXE list...
            ClientConfigList oCCListFromScan = new ClientConfigList();

            // Builds candidate installs from the found paths. Each path must still exist, have a
            // FENMERO_App.ver beside it, and have no ServerManifest.xml there. The client name is
            // the folder that holds the executable; for example, C:\Clients\North\ParadigmPlus.exe
            // gives North.
            foreach (string sLocation in FilePaths)
            {
                if (File.Exists(sLocation))
                {
                    //make sure that this is an actual real client install
                    //v.4.0 - don't include if is a server manifest directory
                    if (File.Exists(sLocation.Substring(0, sLocation.LastIndexOf("\\")) + "\\FENMERO_App.ver")
                        && !(File.Exists(sLocation.Substring(0, sLocation.LastIndexOf("\\")) + "\\ServerManifest.xml")))
                    {
                        ClientConfig oNewFoundRecord = new ClientConfig();
                        oNewFoundRecord.Location = sLocation;

                        string[] sLocations = sLocation.Split('\\');
                        oNewFoundRecord.ClientName = sLocations[sLocations.Length - 2];

                        //check to make sure version is high enough to use autoloading
                        string sVersion = string.Empty;
                        bool bLowVersion = !SharedFunctions.CheckVersion(sLocation.Substring(0, sLocation.LastIndexOf("\\")) + "\\FENMERO_App.ver", ref sVersion);
                        oNewFoundRecord.LowVersion = !bLowVersion;
                        if (bLowVersion)
                            oNewFoundRecord.Version = sVersion;

                        oCCListFromScan.Add(oNewFoundRecord);
                    }
                }
            }

            bool bConfigChanged = false;

            // The saved list is read fresh from disk rather than taken from the service's
            // in-memory list, so this static method needs only the install folder.
            oCCListExisting = new ClientConfigList();
            string sClientConfigLoc = BaseCampAppPath + "\\ClientConfig.config.enc";
            if (File.Exists(sClientConfigLoc))
                oCCListExisting.LoadFromConfig(sClientConfigLoc);

            bConfigChanged = ClientConfigList.MergeLists(oCCListExisting, oCCListFromScan, IsFullSearch);

            // The list is arranged and rewritten only when the merge reports a change; the return
            // value tells the caller to reload it.
            if (bConfigChanged)
            {
                oCCListExisting.ArrangeList();
                oCCListExisting.WriteConfig(BaseCampAppPath + "\\ClientConfig.config.enc");
            }

            return bConfigChanged;
        }

        /// <summary>
        /// if the heartbeat begins to fail, it will kill the integration process and thus enable
        /// a subsequent call to start it again.
        /// </summary>
        private void VerifyIntegrationHeartbeat()
        {
            // A missing heartbeat file, or one whose date text plus 10 minutes is already past,
            // kills every BaseCampIntegrationFramework process. It also clears the integration
            // flag so the next tick can start a new run. Text that does not parse with the
            // MMddyyyy pattern throws, is logged by the outer catch, and kills nothing.
            try
            {
                bool bKillProcess = false;
                string sHeartbeatFile = System.IO.Path.Combine(m_sIntegrationPath, "Heartbeat");
                if (System.IO.File.Exists(sHeartbeatFile))
                {
                    string sText = System.IO.File.ReadAllText(sHeartbeatFile);
                    if (DateTime.ParseExact(sText, "MMddyyyy", CultureInfo.InvariantCulture).AddMinutes(10) < DateTime.Now) // 10 minutes
                    {
                        bKillProcess = true;
                    }
                }
                else
                {
                    bKillProcess = true;
                }

                if (bKillProcess)
                {
                    // Each process is killed separately, so one failure, such as a process that
                    // already exited, does not stop the rest.
                    Process[] aoProcs = Process.GetProcessesByName("BaseCampIntegrationFramework");
                    foreach (Process proc in aoProcs)
                    {
                        try
                        {
                            proc.Kill();
                        }
                        catch (System.Exception ex)
                        {
                            m_oErrorLog.Write(ex);

                            MainService.WriteRemoteError(ex);
                        }
                    }

                    // reset config flag to false
                    // the next call to ProcessTimerEvent with Integration will start another IntegrationFramework.exe
                    m_bIntegrationRunning = false;
                }
            }
            catch(System.Exception ex)
            {
                m_oErrorLog.Write(ex);

                MainService.WriteRemoteError(ex);
            }
        }

        #endregion

        #region Helper Methods

        /// <summary>
        /// Reads optional developer overrides from DevConfig.xml, or from DevConfig.txt if the XML
        /// is absent, as children of the document element. Each recognized child replaces one
        /// setting, and a missing child leaves the current value. Nodes are read in a fixed order,
        /// and the first value that fails to convert throws out of the method, so settings after it
        /// are not applied. Called at start and on every startup tick.
        /// </summary>
        private void LoadDevConfig()
        {
            try
            {
                string sConfigData = string.Empty;
                if (File.Exists(m_sAppPath + "\\DevConfig.xml"))
                {
                    sConfigData = File.ReadAllText(m_sAppPath + "\\DevConfig.xml");
                }
                else if (File.Exists(m_sAppPath + "\\DevConfig.txt"))
                {
                    sConfigData = File.ReadAllText(m_sAppPath + "\\DevConfig.txt");
                }

                if (!string.IsNullOrEmpty(sConfigData))
                {
                    XmlDocument xmlOptions = new XmlDocument();
                    xmlOptions.LoadXml(sConfigData);
                    XmlNode iNode = xmlOptions.DocumentElement;

                    XmlNode oNode;

                    oNode = iNode.SelectSingleNode("TicksAutoloader");
                    if (oNode != null)
                    {
                        // Tick values are millisecond counts parsed as int;
                        // <TicksAutoloader>600000</TicksAutoloader> means 10 minutes and also
                        // turns on override mode.
                        m_lAutoloaderTimerMS = Convert.ToInt32(oNode.InnerText);
                        m_bOverriddenAutoloaderTimerMS = true;
                    }

                    oNode = iNode.SelectSingleNode("TicksUpdate");
                    if (oNode != null)
                    {
                        m_lUpdaterTimerMS = Convert.ToInt32(oNode.InnerText);
                    }

                    oNode = iNode.SelectSingleNode("TicksAutoFind");
                    if (oNode != null)
                    {
                        m_iAutoFindMS = Convert.ToInt32(oNode.InnerText);
                        m_bOverriddenAutoFindFileSystemMS = true;
                    }

                    oNode = iNode.SelectSingleNode("TicksPerfData");
                    if (oNode != null)
                    {
                        m_iPerformanceDataMS = Convert.ToInt32(oNode.InnerText);
                    }

                    oNode = iNode.SelectSingleNode("TicksEmailQueue");
                    if (oNode != null)
                    {
                        m_iEmailQueueTimerMS = Convert.ToInt32(oNode.InnerText);
                    }

                    oNode = iNode.SelectSingleNode("WebServices");
                    if (oNode != null)
                    {
                        // Setting the address here also stops the built-in address probe from
                        // replacing it later.
                        m_sWebServices = oNode.InnerText;
                        m_bWebServicesOverriddenByDevConfig = true;
                    }

                    oNode = iNode.SelectSingleNode("SuppressClientAutoloaderRun");
                    if (oNode != null)
                    {
                        // Boolean nodes go through Convert.ToBoolean, so the text must be True or
                        // False in any letter case; anything else throws.
                        m_bSuppressClientAutoloaderRun = Convert.ToBoolean(oNode.InnerText);
                    }

                    oNode = iNode.SelectSingleNode("TicksCheckConnected");
                    if (oNode != null)
                    {
                        m_iCheckConnectedMS = Convert.ToInt32(oNode.InnerText);
                    }

                    oNode = iNode.SelectSingleNode("SuppressAutoUpdate");
                    if (oNode != null)
                    {
                        m_bSuppressAutoUpdate = Convert.ToBoolean(oNode.InnerText);
                    }

                    oNode = iNode.SelectSingleNode("SuppressIntegrationUpdate");
                    if (oNode != null)
                    {
                        m_bSuppressIntegrationUpdate = Convert.ToBoolean(oNode.InnerText);
                    }

                    oNode = iNode.SelectSingleNode("TicksIntegrationUpdates");
                    if (oNode != null)
                    {
                        m_iIntegrationUpdatesTimerMS = Convert.ToInt32(oNode.InnerText);
                    }

                    oNode = iNode.SelectSingleNode("SuppressAutoFindFileSystem");
                    if (oNode != null)
                    {
                        m_bSuppressAutoFindFileSystem = Convert.ToBoolean(oNode.InnerText);
                    }

                    oNode = iNode.SelectSingleNode("SuppressAutoFindRunningProcessesByName");
                    if (oNode != null)
                    {
                        m_bSuppressAutoFindRunningProcessesByName = Convert.ToBoolean(oNode.InnerText);
                    }

                    oNode = iNode.SelectSingleNode("SuppressAutoFindRunningProcessesWMI");
                    if (oNode != null)
                    {
                        m_bSuppressAutoFindRunningProcessesWMI = Convert.ToBoolean(oNode.InnerText);
                    }

                    oNode = iNode.SelectSingleNode("SuppressColdStart");
                    if (oNode != null)
                    {
                        m_bSkipColdStart = Convert.ToBoolean(oNode.InnerText);
                    }

                    // machine setting
                    oNode = iNode.SelectSingleNode("SuppressParadigmSync");
                    if (oNode != null)
                    {
                        m_bSuppressParadigmSync = Convert.ToBoolean(oNode.InnerText);
                    }
                }
            }
            catch (System.Exception ex)
            {
                m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                MainService.WriteRemoteError(ex);
            }

        }

        /// <summary>
        /// Loads the install GUID from the InstallGUID file if present, then makes sure the
        /// service's registry key records it along with an IsInstalled2 marker. Value names are
        /// matched case-insensitively, and values are written only when missing, so an existing
        /// registry GUID is never replaced. A null registry key is turned into an exception so that
        /// it reaches the error log.
        /// </summary>
        private void GetInstallGuid()
        {
            try
            {
                bool bInstallGuidFileExists = false;
                try
                {
                    // A missing or unreadable file leaves the GUID empty, and the registry GUID is
                    // then not written.
                    if (File.Exists(m_sAppPath + @"\InstallGUID"))
                    {
                        //retrieve GUID from file write in local registry
                        m_gInstallGuid = SharedFunctions.ReadInstallGUID(m_sAppPath + @"\InstallGUID");
                        bInstallGuidFileExists = true;
                    }
                }
                catch
                {
                }

                Microsoft.Win32.RegistryKey oBaseCampRegKey = SharedFunctions.GetBaseCampRegistryKey(true);
                if (oBaseCampRegKey != null)
                {
                    string[] sRegValues = oBaseCampRegKey.GetValueNames();
                    bool bInstallGuid = false; bool bIsInstalled2 = false;
                    if (sRegValues != null)
                    {
                        foreach (string sValueName in sRegValues)
                        {
                            if (sValueName.ToLower() == "installguid")
                            {
                                bInstallGuid = true;
                            }
                            else if (sValueName.ToLower() == "isinstalled2")
                            {
                                bIsInstalled2 = true;
                            }
                        }
                    }

                    if (bInstallGuidFileExists && !bInstallGuid)
                    {
                        oBaseCampRegKey.SetValue("InstallGuid", m_gInstallGuid);
                    }

                    if (!bIsInstalled2)
                    {
                        oBaseCampRegKey.SetValue("IsInstalled2", "True");
                    }

                    //finally close the registry when done
                    oBaseCampRegKey.Close();
                }
                else
                    throw new Exception("Error - registry key is null - unable to access base camp location registry entry");
            }
            catch (Exception ex)
            {
                m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);
                
                MainService.WriteRemoteError(ex);
            }
        }

        /// <summary>
        /// Claims one of two mutually exclusive slots under a lock: Autoloader and Updater share
        /// one slot, and Integration and IntegrationUpdates share the other. It returns true and
        /// sets the caller's flag only when neither flag of the pair is set; for example, while an
        /// autoload runs, an Updater request returns false. The caller must clear its own flag when
        /// done. Any other case returns false.
        /// </summary>
        private bool TryLockInstensiveProcess(TryRunCases TryRunCase)
        {
            lock (SharedLock)
            {
                switch (TryRunCase)
                {
                    case TryRunCases.Autoloader:
                    case TryRunCases.Updater:
                        if (m_bAutoloaderRunning || m_bUpdaterRunning)
                            return false;
                        else if (TryRunCase == TryRunCases.Autoloader)
                        {
                            m_bAutoloaderRunning = true;
                            return true;
                        }
                        else if (TryRunCase == TryRunCases.Updater)
                        {
                            m_bUpdaterRunning = true;
                            return true;
                        }
                        else
                            return false;
                    case TryRunCases.Integration:
                    case TryRunCases.IntegrationUpdates:
                        if (m_bIntegrationRunning || m_bIntegrationUpdatesRunning)
                            return false;
                        else if (TryRunCase == TryRunCases.Integration)
                        {
                            m_bIntegrationRunning = true;
                            return true;
                        }
                        else if (TryRunCase == TryRunCases.IntegrationUpdates)
                        {
                            m_bIntegrationUpdatesRunning = true;
                            return true;
                        }
                        else
                            return false;
                    default:
                        return false;
                }
            }
        }

        /// <summary>
        /// True only when DataAccess.IsAlive reports success for the current address; any exception
        /// counts as unreachable.
        /// </summary>
        private bool CheckIsAlive()
        {
            bool bReturn = true;
            try
            {
                bReturn = (DataAccess.IsAlive(m_sWebServices) == ReturnCodes.Success);
            }
            catch
            {
                bReturn = false;
            }
            return bReturn;
        }

        /// <summary>
        /// Tray files waiting in Updates without a service executable get the same UpdatesAreReady
        /// marker that clsUpdater writes for a tray-only update.
        /// </summary>
        private void CheckForTrayUpdates()
        {
            try
            {
                //2. check for need to restart tray and execute if so
                if (Directory.Exists(m_sAppPath + "\\Updates"))
                {
                    //look for BaseCampTray.exe, and no BaseCampService.exe to write marker file
                    if (File.Exists(m_sAppPath + "\\Updates\\BaseCampTray.exe")
                        && !(File.Exists(m_sAppPath + "\\Updates\\BaseCampService.exe")))
                    {
                        FileStream oFS = File.Create(m_sAppPath + "\\Updates\\UpdatesAreReady");
                        oFS.Close();
                    }
                }

            }
            catch (System.Exception ex)
            {
                m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                MainService.WriteRemoteError(ex);
            }
        }

        /// <summary>
        /// Writes the published version into Service.ver, replacing any old content. clsUpdater
        /// later reads it back and passes it to the web service.
        /// </summary>
        private void WritePublishVersionInfo()
        {
            try
            {
                TextWriter oVerWriter = new StreamWriter(File.Open(m_sAppPath + "\\Service.ver", FileMode.Create));
                oVerWriter.WriteLine(SharedFunctions.GetPublishedVersion);
                oVerWriter.Close();
                SharedFunctions.SetFileSecurity(m_sAppPath + "\\Service.ver");
            }
            catch (System.Exception ex)
            {
                m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                MainService.WriteRemoteError(ex);
            }
        }

        /// <summary>
        /// Check-connected tick: once the web service answers, it starts
        /// BaseCampServiceRestarter.exe if present. The timer keeps running, so each later
        /// successful tick starts the restarter again.
        /// </summary>
        private void CheckConnected(object obj)
        {
            if (CheckIsAlive())
            {
                //the web services can be reached again, so restart the service

                if (File.Exists(m_sAppPath + "\\BaseCampServiceRestarter.exe"))
                {
                    ProcessStartInfo oProcInfo = new ProcessStartInfo(m_sAppPath + "\\BaseCampServiceRestarter.exe");
                    Process.Start(oProcInfo);
                }
            }
        }

        /// <summary>
        /// Adds a watcher for a file named DownloadRequested in each active install's folder.
        /// Folders that do not exist are skipped, and per-install errors are logged without
        /// stopping the loop. Watchers are built only in OnStart, so installs added later get none
        /// until the service starts again.
        /// </summary>
        private void CreateFileWatchers()
        {
            foreach (ClientConfig Rec in m_oCCList)
            {
                if (!Rec.IsRemoved)
                {
                    try
                    {
                        FileSystemWatcher oFileWatcher = new FileSystemWatcher();
                        oFileWatcher.Path = Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\"));

                        if (Directory.Exists(oFileWatcher.Path))
                        {
                            oFileWatcher.Filter = "DownloadRequested";
                            oFileWatcher.IncludeSubdirectories = false;
                            // Created events arrive on a thread-pool thread, so
                            // FileWatcherOnCreate can run at the same time as the timer jobs.
                            oFileWatcher.Created += FileWatcherOnCreate;
                            oFileWatcher.EnableRaisingEvents = true;
                            m_oFileWatchers.Add(oFileWatcher);
                        }
                    }
                    catch (System.Exception e)
                    {
                        m_oErrorLog.Write(e);
                    }
                }
            }
        }

        /// <summary>
        /// Static so that nested classes can report errors. It passes the exception, the static
        /// install GUID, the error log and the current address to DataAccess.WriteRemoteError.
        /// </summary>
        public static void WriteRemoteError(System.Exception ex)
        {
            DataAccess.WriteRemoteError(ex, false, m_gInstallGuid, m_oErrorLog, m_sWebServices);
        }

        /// <summary>
        /// Builds launch parameters for a client's autoloader or autoloader updater from its stored
        /// version. A version that starts with a four-digit part reads build and revision from the
        /// first two parts; otherwise they are the third and fourth. For example, 3.5.3022.224
        /// gives build 3022, which passes the BC check, and 3021.57 gives build 3021 with revision
        /// 57, which passes through the 3021 case. Further flags depend on the build.
        /// </summary>
        public static FENMEROLaunchProcessParams ReturnArgsForAutoloader(ClientConfig Config, BaseCampAdvancedOptions advancedOptions, bool actualClientAutoloader, AutoloaderProcessType AutoloaderProcessType)
        {
            FENMEROLaunchProcessParams oParams = new FENMEROLaunchProcessParams();
            oParams.IncludeProcessInResults = true;

            //version is either "build.revision..." or "major.minor.build.revision"
            string[] sVersionParts = Config.Version.Split('.');
            int iBuild = 0;
            int iRevision = 0;
            // A first part of length 4 selects the build.revision form; anything else is read as
            // major.minor.build.revision.
            if (sVersionParts[0].Length == 4)
            {
                iBuild = Convert.ToInt32(sVersionParts[0]);
                iRevision = Convert.ToInt32(sVersionParts[1]);
            }
            else
            {
                iBuild = Convert.ToInt32(sVersionParts[2]);
                iRevision = Convert.ToInt32(sVersionParts[3]);
            }

            // Builds from 3022 get the BC argument. Builds 3019 to 3021 get it only from a given
            // revision, for example revision 98 or later for 3020; all others get Me.
            bool bSupportsBaseCampParam = iBuild >= 3022;
            if (!bSupportsBaseCampParam)
            {
                switch (iBuild)
                {
                    case 3019:
                        bSupportsBaseCampParam = iRevision >= 102;
                        break;
                    case 3020:
                        bSupportsBaseCampParam = iRevision >= 98;
                        break;
                    case 3021:
                        bSupportsBaseCampParam = iRevision >= 57;
                        break;
                }
            }

            // Skip-UI starts at build 3025 for the autoloader and at 3022 for the updater.
            bool bSkipUserInteraction = false;
            if (AutoloaderProcessType == AutoloaderProcessType.Autoloader)
                bSkipUserInteraction = iBuild >= 3025;
            else if (AutoloaderProcessType == AutoloaderProcessType.AutoloaderUpdater)
                bSkipUserInteraction = iBuild >= 3022;

            bool bTerminalServer = false;
            bool bScheduledTask = false;
            if (AutoloaderProcessType == AutoloaderProcessType.Autoloader)
            {
                // Terminal-server mode needs build 3027 or later with the option set. A null
                // advancedOptions turns it off.
                bTerminalServer = iBuild >= 3027 && advancedOptions != null && advancedOptions.RunningOnTerminalServer;
                if (actualClientAutoloader)
                {
                    // The scheduled-task flag applies only to the client's own autoloader, and
                    // only when forced shutdown is on and the current time is inside its window.
                    if (bTerminalServer && advancedOptions.ForceTerminalServicesShutdown)
                    {
                        bScheduledTask = TimeIsWithinRange(DateTime.Now, advancedOptions.ForceTerminalServicesShutdownStartTime, advancedOptions.ForceTerminalServicesShutdownEndTime);
                    }
                }
            }

            oParams.UserName = Config.UserName;
            oParams.Password = Config.Password;
            // Argument order: BC or Me first, then 1, then the optional flags below.
            oParams.AdditionalParamaters.Add(bSupportsBaseCampParam ? "BC" : "Me");
            oParams.AdditionalParamaters.Add("1");

            if (AutoloaderProcessType == AutoloaderProcessType.Autoloader)
            {
                if (bSkipUserInteraction) oParams.AdditionalParamaters.Add("skipuserinteractionui");
                if (bTerminalServer) oParams.AdditionalParamaters.Add("terminalserver");
                if (bScheduledTask) oParams.AdditionalParamaters.Add("--scheduledtask");
                oParams.TargetApp = FENMEROProcess.Application.Autoloader;
            }
            else if (AutoloaderProcessType == AutoloaderProcessType.AutoloaderUpdater)
            {
                // The updater receives a literal pair of quotes as its third argument, followed by
                // 1 when skip-UI applies.
                oParams.AdditionalParamaters.Add("\"\"");
                if (bSkipUserInteraction) oParams.AdditionalParamaters.Add("1");
                oParams.TargetApp = FENMEROProcess.Application.AutoloaderUpdater;
            }

            return oParams;
        }

        /// <summary>
        /// Compares only the time of day, placing all three values on the date of SpecifiedTime,
        /// with both ends inclusive. If the end is earlier than the start, the window spans
        /// midnight: 22:00 to 02:00 includes 23:30 and 01:00 but not 12:00. Equal start and end
        /// times match only that exact second.
        /// </summary>
        private static bool TimeIsWithinRange(DateTime SpecifiedTime, DateTime StartTime, DateTime EndTime)
        {
            SpecifiedTime = new DateTime(SpecifiedTime.Year, SpecifiedTime.Month, SpecifiedTime.Day, SpecifiedTime.Hour, SpecifiedTime.Minute, SpecifiedTime.Second);

            bool bReturn;
            DateTime dtStart = new DateTime(SpecifiedTime.Year, SpecifiedTime.Month, SpecifiedTime.Day, StartTime.Hour, StartTime.Minute, StartTime.Second);
            DateTime dtEnd = new DateTime(SpecifiedTime.Year, SpecifiedTime.Month, SpecifiedTime.Day, EndTime.Hour, EndTime.Minute, EndTime.Second);

            //range wraps past midnight
            if (dtEnd < dtStart)
                bReturn = SpecifiedTime <= dtEnd || SpecifiedTime >= dtStart;
            else
                bReturn = SpecifiedTime >= dtStart && SpecifiedTime <= dtEnd;

            return bReturn;
        }

        /// <summary>
        /// Resolves both paths and checks that the file lies under the base folder, comparing
        /// case-insensitively. The separator appended to the base keeps C:\App from matching
        /// C:\AppData\x. Resolving .. turns C:\App\..\x into C:\x, which fails the check. Any path
        /// error returns false, which callers treat as an invalid name.
        /// </summary>
        private static bool IsPathInsideFolder(string BaseFolder, string FilePath)
        {
            try
            {
                string sBase = System.IO.Path.GetFullPath(BaseFolder).TrimEnd(System.IO.Path.DirectorySeparatorChar) + System.IO.Path.DirectorySeparatorChar;
                string sFull = System.IO.Path.GetFullPath(FilePath);
                return sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase);
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Finds .NET native image services through WMI and decides whether they can be used.
        /// Version 4 services take priority, and every one must have a start mode of Auto or
        /// Manual. Otherwise every version 2 service must be Auto or Manual and either running or
        /// pending, or stopped when EnsureNGENServiceStarted allows starting it; each stopped one
        /// is started and awaited for up to 45 seconds. With no matching service, a WMI error or
        /// any other state, the method returns false.
        /// </summary>
        private static bool CanGenerateNativeImages(BaseCampAdvancedOptions advancedOptions)
        {
            List<NGENService> oV2Services = new List<NGENService>();
            List<NGENService> oV4Services = new List<NGENService>();

            try
            {
                ManagementObjectSearcher oSearcher = new ManagementObjectSearcher("SELECT * FROM Win32_Service");
                foreach (ManagementObject oService in oSearcher.Get())
                {
                    PropertyData oDisplayNameProp = oService.Properties["DisplayName"];
                    string sDisplayName = string.Empty;
                    if (oDisplayNameProp != null && oDisplayNameProp.Value != null)
                    {
                        sDisplayName = oDisplayNameProp.Value.ToString() ?? string.Empty;
                    }

                    PropertyData oNameProp = oService.Properties["Name"];
                    string sServiceName = string.Empty;
                    if (oNameProp != null && oNameProp.Value != null)
                    {
                        sServiceName = oNameProp.Value.ToString() ?? string.Empty;
                    }

                    NGENService oNgenService = null;
                    bool bIsV4 = false;
                    // A service is recognized by either display name spelling or by its service
                    // name, for both 32-bit and 64-bit.
                    if (sDisplayName == "Microsoft.NET Framework NGEN v4.0.30319_X64"
                        || sDisplayName == "Microsoft.NET Framework NGEN v4.0.30319_X86"
                        || sDisplayName == "Microsoft .NET Framework NGEN v4.0.30319_X64"
                        || sDisplayName == "Microsoft .NET Framework NGEN v4.0.30319_X86"
                        || sServiceName == "clr_optimization_v4.0.30319_64"
                        || sServiceName == "clr_optimization_v4.0.30319_32")
                    {
                        oNgenService = new NGENService();
                        bIsV4 = true;
                    }
                    else if (sDisplayName == "Microsoft.NET Framework NGEN v2.0.50727_X86"
                        || sDisplayName == "Microsoft.NET Framework NGEN v2.0.50727_X64"
                        || sDisplayName == "Microsoft .NET Framework NGEN v2.0.50727_X86"
                        || sDisplayName == "Microsoft .NET Framework NGEN v2.0.50727_X64"
                        || sDisplayName == ".NET Runtime Optimization Service v2.0.50727_X86"
                        || sDisplayName == ".NET Runtime Optimization Service v2.0.50727_X64"
                        || sServiceName == "clr_optimization_v2.0.50727_64"
                        || sServiceName == "clr_optimization_v2.0.50727_32")
                    {
                        oNgenService = new NGENService();
                    }

                    if (oNgenService != null)
                    {
                        oNgenService.DisplayName = sDisplayName;
                        oNgenService.ServiceName = sServiceName;

                        PropertyData oStartModeProp = oService.Properties["StartMode"];
                        if (oStartModeProp != null && oStartModeProp.Value != null)
                            oNgenService.StartMode = oStartModeProp.Value.ToString();

                        PropertyData oStateProp = oService.Properties["State"];
                        if (oStateProp != null && oStateProp.Value != null)
                            oNgenService.State = oStateProp.Value.ToString();

                        (bIsV4 ? oV4Services : oV2Services).Add(oNgenService);
                    }
                }
            }
            catch (System.Exception ex)
            {
                m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);
                return false;
            }

            if (oV4Services.Count > 0)
            {
                foreach (NGENService oNgenService in oV4Services)
                {
                    if (oNgenService.StartMode != "Auto" && oNgenService.StartMode != "Manual")
                    {
                        return false;
                    }
                }
                return true;
            }
            else if (oV2Services.Count > 0)
            {
                List<NGENService> oServicesToStart = new List<NGENService>();
                foreach (NGENService oNgenService in oV2Services)
                {
                    if (oNgenService.StartMode != "Auto" && oNgenService.StartMode != "Manual")
                    {
                        return false;
                    }

                    if (oNgenService.State == "Start Pending" || oNgenService.State == "Continue Pending" || oNgenService.State == "Running")
                    {
                        //already running or about to be
                    }
                    else if (oNgenService.State == "Stopped" && advancedOptions.EnsureNGENServiceStarted)
                    {
                        oServicesToStart.Add(oNgenService);
                    }
                    else
                    {
                        return false;
                    }
                }

                foreach (NGENService oNgenService in oServicesToStart)
                {
                    // If the service is not running after 45 seconds, WaitForStatus throws
                    // System.ServiceProcess.TimeoutException, the type aliased at the top of the
                    // file.
                    ServiceController oController = new ServiceController(oNgenService.DisplayName);
                    oController.Start();
                    oController.WaitForStatus(ServiceControllerStatus.Running, new TimeSpan(0, 0, 45));
                }
                return true;
            }
            else
            {
                return false;
            }
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Handles a DownloadRequested file in a client folder. It finds the active install whose
        /// folder equals the watcher's path, runs that install's autoloader as a manual run, and
        /// deletes the request file. The folder comparison is an exact, case-sensitive string
        /// match.
        /// </summary>
        private void FileWatcherOnCreate(object sender, FileSystemEventArgs e)
        {
            // Waits 10 seconds on this callback thread before processing.
            Thread.Sleep(10000);

            var fileSystemWatch = (FileSystemWatcher)sender;
            foreach (ClientConfig Rec in m_oCCList)
            {
                if (!Rec.IsRemoved)
                {
                    if (Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\")) == fileSystemWatch.Path)
                    {
                        clsProcessAutoloaders oProcAL = new clsProcessAutoloaders(m_oErrorLog, m_oPTSLog,
                            m_oDebugLog, m_oRecentLog, m_sAppPath, m_oUpdaterLog, m_sWebServices, m_oCCList.Clone(),
                            m_bSuppressClientAutoloaderRun, true, m_oAdvOptions, m_bSuppressParadigmSync);
                        oProcAL.ProcessAutoloader(Rec);

                        if (File.Exists(Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\")) + "\\DownloadRequested"))
                            File.Delete(Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\")) + "\\DownloadRequested");
                        break;
                    }
                }
            }
        }
        #endregion

        #region Component Initialization Methods

        /// <summary>
        /// Disposes the designer components, then the base service.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer setup; the constructor overwrites ServiceName afterwards.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            this.ServiceName = "Service1";
        }

        /// <summary>
        /// Runs the autoload cycle for client installs. It refreshes the backup flag and
        /// credentials, checks throttling with the web service, stages the autoloader files in a
        /// temp folder, and runs the staged autoloader and then the client's own autoloader. It
        /// also syncs users and trims the logs. ManualRun marks runs started from a
        /// DownloadRequested file, which are logged with the manual code variants.
        /// </summary>
        private class clsProcessAutoloaders
        {
            private LogFile m_oErrorLog = null;
            private LogFile m_oPTSLog = null;
            private LogFile m_oDebugLog = null;
            private LogFile m_oRecentLog = null;
            private LogFile m_oUpdaterLog = null;
            private string m_sAppPath = string.Empty;
            private string m_sTempPath = string.Empty;
            private string m_sLogPath = string.Empty;
            private string m_sClientTempPath = string.Empty;
            private string m_sWebServices = string.Empty;
            private ClientConfigList m_oCCList = null;
            private bool m_bSuppressClientAutoloaderRun = false;
            private bool m_bSuppressParadigmSync = false;
            private bool m_bManualRun = false;

            private BaseCampCommon.BaseCampAdvancedOptions m_oAdvOptions = null;

            /// <summary>
            /// A null list becomes an empty one, so Run does nothing rather than failing. The temp
            /// and log paths are derived from the install folder.
            /// </summary>
            public clsProcessAutoloaders(LogFile ErrorLog, LogFile PTSLog, LogFile DebugLog, LogFile RecentLog, string AppPath,
                LogFile UpdaterLog, string WebServices, ClientConfigList List, bool SuppressClientAutoloaderRun, bool ManualRun, BaseCampAdvancedOptions AdvancedOptions, bool SuppressParadigmSync)
            {
                m_oAdvOptions = AdvancedOptions;
                m_oErrorLog = ErrorLog;
                m_oPTSLog = PTSLog;
                m_oDebugLog = DebugLog;
                m_oRecentLog = RecentLog;
                m_oUpdaterLog = UpdaterLog;
                m_sAppPath = AppPath;
                m_sTempPath = AppPath + "\\ServiceTemp";
                m_sLogPath = Path.Combine(AppPath, "ServiceLogs");
                m_sWebServices = WebServices;
                m_bManualRun = ManualRun;
                if (List != null)
                    m_oCCList = List;
                else
                    m_oCCList = new ClientConfigList();

                m_bSuppressClientAutoloaderRun = SuppressClientAutoloaderRun;
                m_bSuppressParadigmSync = SuppressParadigmSync;
            }

            /// <summary>
            /// Processes each active install in turn and saves the whole list after each one, so
            /// versions and credentials found so far survive a failure later in the loop. Log
            /// trimming runs once, after all installs.
            /// </summary>
            public void Run()
            {
                try
                {
                    foreach (ClientConfig Rec in m_oCCList)
                    {
                        if (!Rec.IsRemoved)
                        {
                            string sClientFolder = Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\"));
                            ProcessAutoloader(Rec);
                            m_oCCList.WriteConfig(m_sAppPath + "\\ClientConfig.config.enc");
                        }
                    }

                    ManageLogFiles();
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }
            }

            /// <summary>
            /// Full cycle for one install. The backup flag is fetched first and mirrored as
            /// UseBackup.dat. Installs with a ServerManifest.xml, or with a live staged run found
            /// by CheckForOrphans, skip the autoloader but still get the user sync and history
            /// trim. The autoloader runs only when the record can be updated, both credentials are
            /// present, and the install is enabled or this is a manual run.
            /// </summary>
            public void ProcessAutoloader(ClientConfig Rec)
            {
                try
                {
                    //11. call GetUseBackupStatus and create or delete file respectively
                    DataAccess.GetUseBackupStatus(m_gInstallGuid, Rec, m_oErrorLog, m_sWebServices);
                    CreateNDeleteBackUpFile(Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\")), Rec.UseBackup);

                    if (!(File.Exists(Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\")) + "\\ServerManifest.xml"))
                        && !(CheckForOrphans(Rec)))
                    {
                        //2. Load UserInfo file to get username and password
                        string sClientFolder = Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\"));
                        // Credentials come from the client folder's UserInfo file unless an
                        // IgnoreUserInfo file exists in the install folder.
                        if (!File.Exists(m_sAppPath + "\\IgnoreUserInfo") && File.Exists(sClientFolder + "\\UserInfo"))
                        {
                            UserInfoList oUserInfoList = new UserInfoList();
                            oUserInfoList.LoadFromFile(sClientFolder + "\\UserInfo");

                            if (oUserInfoList != null)
                            {
                                // The list is reversed and its first entry taken, which is the
                                // last entry in the file's order.
                                oUserInfoList.Reverse();
                                Rec.UserName = oUserInfoList[0].UserName;
                                Rec.Password = oUserInfoList[0].Password;
                            }
                        }


                        //4. skip if Rec contains blank username or password
                        if (Rec.CanBeUpdated() && Rec.UserName.Length > 0 && Rec.Password.Length > 0 && (m_bManualRun || Rec.ProcessAutoloadersEnabled))
                        {
                            //05. check for throttling options. get new values from webservice. 
                            //06. if not over throttling limit, continue. 
                            //07. increment +1 to throttling value before getting files (because the client exe could be long running)
                            //08. after getting files, if incremented throttling value by one earlier, then decrement it now (process may have crashed)
                            if (AllowToRun(Rec))
                            {
                                //13. Autoloader
                                string sWorkingDir = Rec.Location;
                                sWorkingDir = sWorkingDir.Substring(0, sWorkingDir.LastIndexOf("\\"));

                                // The client's autoloader updater runs first, before any files are
                                // staged.
                                RunActualClientAutoloaderProcess(Rec, sWorkingDir, AutoloaderProcessType.AutoloaderUpdater);

                                if (CopyAutoloaderFiles(Rec))
                                {
                                    string sAppSpecificValues = string.Empty;
                                    bool bHasAppSpecific = false;
                                    string sConfigFile = Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\")) + "\\BaseCampAutoloaderIP.config";

                                    // App-specific overrides from the web service are written to
                                    // BaseCampAutoloaderIP.config in the client folder and deleted
                                    // after the run; their presence also turns on remote exit-code
                                    // messages.
                                    if (DataAccess.AutoloaderConfigOverridesGetRecordsByAppName(Rec.ClientName, m_oErrorLog, m_sWebServices, out sAppSpecificValues, m_gInstallGuid) == ReturnCodes.Success)
                                    {
                                        if (!string.IsNullOrEmpty(sAppSpecificValues))
                                        {
                                            // WriteRaw writes the service's text unchanged,
                                            // without escaping or validation.
                                            XmlTextWriter oTW = new XmlTextWriter(new StreamWriter(System.IO.File.Open(sConfigFile, FileMode.Create)));
                                            oTW.WriteRaw(sAppSpecificValues);
                                            oTW.Flush();
                                            oTW.Close();

                                            bHasAppSpecific = true;
                                        }
                                    }

                                    bool bContinue = true;
                                    // The throttle count is raised before the run and lowered
                                    // afterwards only if the raise succeeded, so a failed raise is
                                    // not followed by a decrement. The autoloader runs in either
                                    // case.
                                    ReturnCodes iReturnCode1 = DataAccess.IncrementThrottlingCount(Rec, m_oErrorLog, m_sWebServices, m_gInstallGuid);
                                    if (iReturnCode1 != ReturnCodes.Success)
                                    {
                                        bContinue = false;
                                    }

                                    StartAutoloader(Rec, bHasAppSpecific);

                                    if (bContinue)
                                    {
                                        ReturnCodes iReturnCode2 = DataAccess.DecrementThrottlingCount(Rec, m_oErrorLog, m_sWebServices, m_gInstallGuid);
                                    }

                                    if (File.Exists(sConfigFile))
                                    {
                                        File.Delete(sConfigFile);
                                    }

                                    // The version is re-read after the run, since the run may have
                                    // changed the client's version file.
                                    string sVersion = string.Empty;
                                    SharedFunctions.CheckVersion(Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\")) + "\\FENMERO_App.ver", ref sVersion);
                                    Rec.Version = sVersion;
                                }
                            }
                            else
                            {
                                // A throttling denial is written only to the history log.
                                WriteOutputToLogFiles(true, false, AutoloaderExitCodes.BaseCampThrottlingDenial, Rec);
                            }
                        }
                    }


                    //add this after throttling limit, because for some servers, this might be the slowest thing to process
                    if (m_oAdvOptions != null && !(m_oAdvOptions.DisableAutoloaderProcess) && !(m_oAdvOptions.DisableDatabaseSyncForAllUsers))
                    {
                        // User sync runs for every install that reaches this point, including
                        // server-manifest and skipped installs, unless the autoloader process or
                        // user sync for all users is disabled.
                        StartDatabaseSync(Rec);
                    }

                    // The history log is trimmed after every install, not only at the end of Run.
                    m_sLogPath = Path.Combine(m_sAppPath, "ServiceLogs");
                    if (!Directory.Exists(m_sLogPath))
                    {
                        Directory.CreateDirectory(m_sLogPath);
                        SharedFunctions.SetDirSecurity(m_sLogPath);
                    }

                    UpdateLogFile(m_sLogPath + "\\history.log");

                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex);

                    MainService.WriteRemoteError(ex);
                }
            }

            /// <summary>
            /// Rewrites a log, keeping each line for which DeleteExpiredHistoryRecords returns
            /// false and joining them with CRLF. Lines without a parseable timestamp are kept.
            /// Errors are swallowed.
            /// </summary>
            private void UpdateLogFile(string sFilePath)
            {
                try
                {
                    StringBuilder sbLogFile = new StringBuilder();
                    string[] sLogDetails = File.ReadAllLines(sFilePath);
                    foreach (string sLogDetail in sLogDetails)
                    {
                        DeleteExpiredHistoryRecords(sLogDetail);
                        if (DeleteExpiredHistoryRecords(sLogDetail))
                        {
                            continue;
                        }
                        sbLogFile.Append(sLogDetail + "\r\n");
                    }

                    File.WriteAllText(sFilePath, sbLogFile.ToString());
                }
                catch
                {
                }
            }

            /// <summary>
            /// method to delete entries from base camp log that are older than 7 days.
            /// </summary>
            /// <param name="sLogDetails"></param>
            private bool DeleteExpiredHistoryRecords(string sLogDetails)
            {
                // A line is expired when its text before the first | parses as a date more than 7
                // whole days ago. TimeSpan.Days counts whole days, so an age of 7 days 23 hours is
                // kept and 8 days is removed.
                bool bIsExpired = false;
                try
                {
                    DateTime dTimeStamp;
                    string[] sDetails = sLogDetails.Split('|');
                    if (sDetails.Length > 0)
                    {
                        string sTimeStamp = sDetails[0];
                        if (DateTime.TryParse(sTimeStamp, out dTimeStamp))
                        {
                            DateTime dDateToday = DateTime.Now;
                            TimeSpan tsTimeSpan = dDateToday - dTimeStamp;
                            if (tsTimeSpan.Days > 7)
                            {
                                bIsExpired = true;
                            }
                        }
                    }
                }
                catch
                {
                }

                return bIsExpired;
            }

            /// <summary>
            /// Looks for staging folders under ServiceTemp whose service.xml points at this
            /// install's folder. If such a folder exists and the install's Heartbeat file was
            /// written in the last 10 minutes, it returns true and this cycle skips the autoloader.
            /// Errors are logged and treated as no orphan.
            /// </summary>
            private bool CheckForOrphans(ClientConfig Rec)
            {
                try
                {
                    if (Directory.Exists(m_sTempPath))
                    {
                        string[] Folders = Directory.GetDirectories(m_sTempPath);
                        if (Folders.Length != 0)
                        {
                            for (int i = 0; i < Folders.Length; i++)
                            {
                                if (File.Exists(Folders[i] + "\\service.xml"))
                                {
                                    string sPath = ReadServiceXML(Folders[i] + "\\service.xml");
                                    if (!string.IsNullOrEmpty(sPath))
                                    {
                                        // Matched by exact string equality with the install's
                                        // folder.
                                        if (sPath == Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\")))
                                        {
                                            // Read Heartbeat file to see if it is older than 10 minutes
                                            FileInfo fRec = new FileInfo(sPath + "\\Heartbeat");
                                            if (MonitorClientHeartbeat(fRec))
                                            {
                                                return true;
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }

                return false;
            }

            /// <summary>
            /// Stages the autoloader files for an install in ServiceTemp\&lt;client folder
            /// name&gt;, recreated empty each time. The web service gives file names that are
            /// appended straight to both folders. Names that would leave either folder are logged
            /// and skipped, and names with no local file are skipped silently. Returns false, with
            /// a log entry, on a service or copy failure.
            /// </summary>
            private bool CopyAutoloaderFiles(ClientConfig Rec)
            {
                try
                {
                    List<string> oFileList = new List<string>();

                    ReturnCodes iReturnCode = ReturnCodes.NetworkProblems;
                    iReturnCode = DataAccess.GetAutoloaderFilesList(oFileList, m_oErrorLog, m_sWebServices, m_gInstallGuid);
                    if (iReturnCode != ReturnCodes.Success)
                    {
                        m_oErrorLog.Write("ReturnCode from WebService: " + iReturnCode);
                        m_oPTSLog.Write(AutoloaderExitCodes.CannotConnectToServer, Rec);
                        m_oRecentLog.Write(AutoloaderExitCodes.CannotConnectToServer, Rec);
                        return false;
                    }

                    string sClientFolder = Rec.Location.Substring(0, Rec.Location.LastIndexOf('\\'));

                    //create directory in temp
                    string[] sLocations = Rec.Location.Split('\\');
                    // m_sClientTempPath is a field, and StartAutoloader relies on it having been
                    // set by this call for the same install.
                    m_sClientTempPath = m_sTempPath + "\\" + sLocations[sLocations.Length - 2];
                    if (Directory.Exists(m_sClientTempPath))
                        Directory.Delete(m_sClientTempPath, true);
                    Directory.CreateDirectory(m_sClientTempPath);

                    //copy all required files into temp
                    // write service info to a file for deleting later in case of orphans
                    TextWriter tw = new StreamWriter(File.Open(m_sClientTempPath + "\\service.xml", FileMode.Create));
                    tw.WriteLine(GetServiceXML(Rec));
                    tw.Close();

                    foreach (string file in oFileList)
                    {
                        if (!IsPathInsideFolder(sClientFolder, sClientFolder + file)
                            || !IsPathInsideFolder(m_sClientTempPath, m_sClientTempPath + file))
                        {
                            m_oErrorLog.Write("Invalid autoloader file name: " + file);
                            continue;
                        }

                        if (File.Exists(sClientFolder + file))
                        {
                            File.Copy(sClientFolder + file, m_sClientTempPath + file);
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    m_oPTSLog.Write(AutoloaderExitCodes.ErrorOccurred, Rec);
                    m_oRecentLog.Write(AutoloaderExitCodes.ErrorOccurred, Rec);

                    MainService.WriteRemoteError(ex);

                    return false;
                }

                return true;
            }

            /// <summary>
            /// Creates or removes UseBackup.dat in the client folder to match the web service's
            /// backup flag. Creation is skipped when the folder no longer exists.
            /// </summary>
            private void CreateNDeleteBackUpFile(String clientFolder, bool UseBackup)
            {
                string sBackupFile = clientFolder + "\\UseBackup.dat";
                try
                {
                    if (UseBackup)
                    {
                        if (Directory.Exists(Path.GetDirectoryName(sBackupFile)))
                        {
                            FileStream backupFile = File.Create(sBackupFile);
                            backupFile.Close();
                        }
                    }
                    else
                    {
                        if (File.Exists(sBackupFile))
                        {
                            File.Delete(sBackupFile);
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);
                }
            }

            /// <summary>
            /// Runs the client executable with SyncInternalUsers under the install's credentials
            /// and waits for it with no time limit. A missing ParadigmPlus.exe is logged as an
            /// error. A non-zero exit code is logged to both logs and to the error log as a
            /// SyncAllInternalUsersExitCodes value.
            /// </summary>
            private void StartDatabaseSync(ClientConfig Rec)
            {
                int iExitCode = -1;

                //18. check for existence of the target app exe
                string sClientFolder = Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\"));
                string sTargetApp = sClientFolder + "\\ParadigmPlus.exe";
                if (!File.Exists(sTargetApp))
                {
                    m_oPTSLog.Write(AutoloaderExitCodes.ErrorOccurred, Rec);
                    m_oRecentLog.Write(AutoloaderExitCodes.ErrorOccurred, Rec);
                }
                else
                {
                    string sTA = sClientFolder + "\\ParadigmPlus.exe ";

                    FENMEROLaunchProcessParams oParams = new FENMEROLaunchProcessParams();
                    oParams.IncludeProcessInResults = true;
                    oParams.LocationOfExecutable = sClientFolder;
                    oParams.TargetApp = FENMEROProcess.Application.Braberen;
                    oParams.UserName = Rec.UserName;
                    oParams.Password = Rec.Password;
                    oParams.AdditionalParamaters.Add("SyncInternalUsers");

                    //19. run target app now, targeted at class syncautoloader (has quiet loader attributes for client to use to allow auto login)
                    FENMEROLaunchProcessResult oLaunchResults = FENMEROProcess.Launch(oParams);
                    using (Process oProcess = oLaunchResults.Process)
                    {
                        //Set the priority as low as possible

                        if (!oProcess.HasExited)
                            oProcess.PriorityClass = ProcessPriorityClass.BelowNormal;

                        oProcess.WaitForExit();
                        iExitCode = oProcess.ExitCode;

                        if (iExitCode != 0)
                        {
                            WriteOutputToLogFiles(true, true, (SyncAllInternalUsersExitCodes)iExitCode, Rec);
                            m_oErrorLog.Write((SyncAllInternalUsersExitCodes)iExitCode, Rec);
                        }
                    }
                }

            }

            /// <summary>
            /// Runs the staged Autoloader.exe for an install and acts on its exit code. While it
            /// runs, the client's Heartbeat file is checked every 2 minutes. If the heartbeat is
            /// older than 10 minutes, it is checked again after 2 seconds, and if still stale the
            /// process is killed and a stale-heartbeat code is logged. The staging folder is
            /// removed afterwards.
            /// </summary>
            private void StartAutoloader(ClientConfig Rec, bool WriteExitCodesToRemoteMessages)
            {
                int iExitCode = -1;

                try
                {
                    //18. check for existence of the autoloader exe in the temp client directory
                    if (!File.Exists(m_sClientTempPath + "\\Autoloader.exe"))
                    {
                        m_oErrorLog.Write("Autoloader.exe file not found in temp client directory");
                        m_oPTSLog.Write(AutoloaderExitCodes.ErrorOccurred, Rec);
                        m_oRecentLog.Write(AutoloaderExitCodes.ErrorOccurred, Rec);
                    }
                    else
                    {
                        // Arguments are built for the staged copy (actualClientAutoloader is
                        // false), so the scheduled-task flag is never added here.
                        FENMEROLaunchProcessParams oParams = ReturnArgsForAutoloader(Rec, m_oAdvOptions, false, AutoloaderProcessType.Autoloader);

                        oParams.LocationOfExecutable = m_sClientTempPath;

                        //19. run target app now, targeted at class syncautoloader (has quiet loader attributes for client to use to allow auto login)
                        FENMEROLaunchProcessResult oLaunchResults = FENMEROProcess.Launch(oParams);

                        using (Process oProcess = oLaunchResults.Process)
                        {
                            //Set the priority as low as possible
                            if (!oProcess.HasExited) oProcess.PriorityClass = ProcessPriorityClass.BelowNormal;

                            string sHeartbeatFile = Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\")) + "\\Heartbeat";
                            FileInfo fRec = new FileInfo(sHeartbeatFile);

                            // Waits in 2-minute slices so that the heartbeat can be checked
                            // between them.
                            while (!oProcess.WaitForExit(MILLISECONDS_PER_MINUTE * 2))
                            {
                                fRec.Refresh();

                                // Every 2 minutes we check the status of the client Heartbeat...
                                if (!MonitorClientHeartbeat(fRec))
                                {
                                    // Wait two seconds, see if the heartbeat refreshed...
                                    Thread.Sleep(2 * MILLISECONDS_PER_SECOND);
                                    fRec.Refresh();

                                    if (!MonitorClientHeartbeat(fRec))
                                    {
                                        //still stale, so log and kill it...
                                        if (m_bManualRun)
                                        {
                                            WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ManualRunAutoloaderHeartbeatStale, Rec);
                                        }
                                        else
                                        {
                                            WriteOutputToLogFiles(true, true, AutoloaderExitCodes.AutoloaderHeartbeatStale, Rec);
                                        }
                                        // After Kill, the next wait in the loop returns once the
                                        // process has ended, and its exit code is read below.
                                        oProcess.Kill();

                                        // Adding this code to delete the stale heartbeat file IF still exists...
                                        if (File.Exists(sHeartbeatFile)) File.Delete(sHeartbeatFile);
                                    }
                                }
                            }

                            iExitCode = oProcess.ExitCode;

                            // True when app-specific overrides were written for this run; the exit
                            // code is then also sent as a remote message.
                            if (WriteExitCodesToRemoteMessages)
                            {
                                // handle remote message writes for autoloader child process after parent process exits
                                DataAccess.WriteRemoteMessage(m_gInstallGuid, iExitCode.ToString(), m_oErrorLog, m_sWebServices);
                            }
                        }

                        // Negative exit codes become 101 before being cast to AutoloaderExitCodes.
                        if (iExitCode < 0) iExitCode = 101;

                        // Codes 0 and 5 go on to the client's own autoloader unless that step is
                        // suppressed; any other code is logged as a failure.
                        if (iExitCode == 0 || iExitCode == 5)
                        {
                            if (!m_bSuppressClientAutoloaderRun)
                            {
                                RunActualClientAutoloader(Rec, iExitCode, WriteExitCodesToRemoteMessages);
                            }
                            else
                            {
                                if (m_bManualRun)
                                {
                                    // Manual-run codes are the same values plus 100, so 5 is
                                    // logged as 105.
                                    WriteOutputToLogFiles(true, true, (AutoloaderExitCodes)iExitCode + 100, Rec);
                                }
                                else
                                {
                                    WriteOutputToLogFiles(true, true, (AutoloaderExitCodes)iExitCode, Rec);
                                }
                            }
                        }
                        else
                        {
                            if (m_bManualRun)
                            {
                                WriteOutputToLogFiles(true, true, (AutoloaderExitCodes)iExitCode + 100, Rec);
                            }
                            else
                            {
                                WriteOutputToLogFiles(true, true, (AutoloaderExitCodes)iExitCode, Rec);
                            }
                            m_oErrorLog.Write((AutoloaderExitCodes)iExitCode, Rec);
                        }
                    }

                    // Rebuilds the staging folder name from the location's parent folder, using
                    // the same rule as CopyAutoloaderFiles.
                    string sShortFolderName = Rec.Location.Split('\\')[Rec.Location.Split('\\').Length - 2];
                    string sTempFolder = m_sTempPath + "\\" + sShortFolderName;
                    if (Directory.Exists(sTempFolder))
                        Directory.Delete(sTempFolder, true);
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);

                    if (m_bManualRun)
                    {
                        WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ManualRunErrorOccurred, Rec);
                    }
                    else
                    {
                        WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ErrorOccurred, Rec);
                    }
                }
            }

            /// <summary>
            /// Produces the service.xml text: an indented ServiceSettings element that holds one
            /// Path element with the client folder, with no XML declaration. On an error it returns
            /// whatever was written so far.
            /// </summary>
            private string GetServiceXML(ClientConfig Rec)
            {
                StringBuilder service = new StringBuilder();
                try
                {
                    string sClientFolder = Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\"));

                    XmlWriterSettings s = new XmlWriterSettings();
                    s.Indent = true;
                    s.OmitXmlDeclaration = true;
                    s.ConformanceLevel = ConformanceLevel.Auto;

                    XmlWriter wtr = XmlWriter.Create(service, s);
                    wtr.WriteStartElement("ServiceSettings");

                    wtr.WriteStartElement("Path");
                    wtr.WriteString(sClientFolder);
                    wtr.WriteEndElement();

                    wtr.WriteEndElement();
                    wtr.Flush();
                    wtr.Close();
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }

                return service.ToString();
            }

            /// <summary>
            /// Returns the Path value from a service.xml only when it names a folder that exists.
            /// Otherwise, or on an error, it returns an empty string.
            /// </summary>
            private string ReadServiceXML(string Path)
            {
                try
                {
                    FileInfo oFI = new FileInfo(Path);

                    if (oFI.Exists)
                    {
                        XmlDocument iXmlDocumentClientService = new XmlDocument();
                        iXmlDocumentClientService.Load(oFI.FullName);
                        XmlNode oDocElement = iXmlDocumentClientService.DocumentElement;

                        if (oDocElement != null)
                        {
                            XmlNode SerVerPath = oDocElement.SelectSingleNode("Path");

                            if (SerVerPath != null && !(String.IsNullOrEmpty(SerVerPath.InnerText)))
                            {
                                if (Directory.Exists(SerVerPath.InnerText)) return SerVerPath.InnerText;
                            }
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }

                return string.Empty;
            }

            private void ManageLogFiles()
            {
                //check recent.log for recordsets older than 60 minutes and remove them
                ManageLogFile(m_oRecentLog, RECENT_LOG_HOLD_MINS, true);

                //check pts.log for recordsets older than 90 days and remove them
                ManageLogFile(m_oPTSLog, PTS_LOG_HOLD_DAYS, false);

                //check error.log for records older than 90 days and remove them
                ManageLogFile(m_oErrorLog, ERROR_LOG_HOLD_DAYS, false);

                //check updater.log for records older than 90 days and remove them
                ManageLogFile(m_oUpdaterLog, UPDATER_LOG_HOLD_DAYS, false);
            }

            /// <summary>
            /// Rewrites a log, keeping only entries younger than PurgeMeasure. Each line's text
            /// before the first | is parsed as an invariant-culture date. For the recent log, age
            /// is in whole minutes, (days × 24 + hours) × 60 + minutes, so 1 h 5 min gives 65,
            /// which is not under 60 and is dropped. Other logs compare whole days, so an
            /// 89-day-old entry stays and a 90-day one goes.
            /// </summary>
            private void ManageLogFile(LogFile Log, int PurgeMeasure, bool IsRecentLog)
            {
                try
                {
                    //remove records older than the purge measure
                    string sLogPath = Log.Path;
                    if (File.Exists(sLogPath))
                    {
                        string[] sLines = File.ReadAllLines(sLogPath);
                        // The file is reopened in Create mode before the loop, so only the lines
                        // written back remain.
                        TextWriter tw = new StreamWriter(File.Open(sLogPath, FileMode.Create));
                        for (int i = 0; i < sLines.Length; i++)
                        {
                            string[] items = sLines[i].Split('|');
                            DateTime dt = Convert.ToDateTime(items[0], CultureInfo.InvariantCulture);
                            DateTime dNow = DateTime.Now;
                            TimeSpan ts = dNow.Subtract(dt);
                            if (IsRecentLog)
                            {
                                int iMin = (ts.Days * 24 + ts.Hours) * RECENT_LOG_HOLD_MINS + ts.Minutes;
                                if (iMin < PurgeMeasure)
                                    tw.WriteLine(sLines[i]);
                            }
                            else
                            {
                                int iMin = ts.Days;
                                if (iMin < PurgeMeasure)
                                    tw.WriteLine(sLines[i]);
                            }
                        }
                        tw.Close();
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }
            }

            /// <summary>
            /// Returns false when the heartbeat file is missing or was last written more than 10
            /// minutes ago; a file written 9 minutes ago counts as alive, 11 minutes ago as stale.
            /// Any error is logged and counts as alive.
            /// </summary>
            private bool MonitorClientHeartbeat(FileInfo FileInfo)
            {
                try
                {
                    // At first, assume file is stale (aka, client crashed or is broken)
                    if (!FileInfo.Exists || FileInfo == null)
                    {
                        return false;
                    }

                    DateTime dtLastWriteTime = FileInfo.LastWriteTime;
                    if (dtLastWriteTime.CompareTo(DateTime.Now.AddMinutes(-10)) < 0)
                    {
                        return false;
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }

                // Looks like the client is running...
                return true;
            }

            /// <summary>
            /// Runs the client's own autoloader after a successful staged run. PM_Lock in the
            /// client folder holds the current time while it runs and is removed at the end. Exit
            /// code 1 or 2 triggers the updater and a second autoloader run, whose code is then the
            /// one logged; otherwise the first code is logged. Paradigm sync is queued when not
            /// suppressed, neither run returned 1, and the client supports the sync parameter.
            /// </summary>
            private void RunActualClientAutoloader(ClientConfig Rec, int ExitCode, bool WriteExitCodesToRemoteMessages)
            {
                try
                {

                    string sWorkingDir = Rec.Location;
                    sWorkingDir = sWorkingDir.Substring(0, sWorkingDir.LastIndexOf("\\"));

                    // PM_Lock is written before the launch and then refreshed every minute by
                    // RunActualClientAutoloaderProcess.
                    TextWriter tw = new StreamWriter(File.Open(sWorkingDir + "\\PM_Lock", FileMode.Create));
                    tw.WriteLine(DateTime.Now.ToString(CultureInfo.InvariantCulture));
                    tw.Close();

                    int iRealExitCode = RunActualClientAutoloaderProcess(Rec, sWorkingDir, AutoloaderProcessType.Autoloader);
                    int iSubsequentExitCode = 0;

                    if (WriteExitCodesToRemoteMessages)
                    {
                        // handle remote message writes for actual client autoloader child process after parent process exits
                        DataAccess.WriteRemoteMessage(m_gInstallGuid, iRealExitCode.ToString(), m_oErrorLog, m_sWebServices);
                    }

                    // Codes 1 and 2 take the update path: the updater, then a second autoloader
                    // run.
                    if (iRealExitCode == 2 || iRealExitCode == 1)
                    {
                        RunActualClientAutoloaderProcess(Rec, sWorkingDir, AutoloaderProcessType.AutoloaderUpdater);
                        iSubsequentExitCode = RunActualClientAutoloaderProcess(Rec, sWorkingDir, AutoloaderProcessType.Autoloader);
                        if (WriteExitCodesToRemoteMessages)
                        {
                            // handle remote message writes for actual client autoloader child process after parent process exits
                            DataAccess.WriteRemoteMessage(m_gInstallGuid, iSubsequentExitCode.ToString(), m_oErrorLog, m_sWebServices);
                        }

                        switch (iSubsequentExitCode)
                        {
                            case 1:
                                if (m_bManualRun)
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ManualRunErrorOccurred, Rec);
                                }
                                else
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ErrorOccurred, Rec);
                                }
                                m_oErrorLog.Write(AutoloaderExitCodes.ErrorOccurred, Rec);
                                break;
                            case 0:
                                if (m_bManualRun)
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ManualRunCacheUpdatedAndSuccess, Rec);
                                }
                                else
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.CacheUpdatedAndSuccess, Rec);
                                }
                                // Exit code 0 also removes the AutoloaderFiles folder.
                                DeleteAutoloaderFiles(sWorkingDir);
                                break;
                            case 5:
                                if (m_bManualRun)
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ManualRunNoUpdatesNeeded, Rec);
                                }
                                else
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.NoUpdatesNeeded, Rec);
                                }
                                break;
                            case 3:
                                if (m_bManualRun)
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ManualRunCacheUpdatedAndAutoloaderRunning, Rec);
                                }
                                else
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.CacheUpdatedAndAutoloaderRunning, Rec);
                                }
                                break;
                            case 2:
                                if (m_bManualRun)
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ManualRunAutoloaderUpdateNeeded, Rec);
                                }
                                else
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.AutoloaderUpdateNeeded, Rec);
                                }
                                break;
                            default:
                                if (m_bManualRun)
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ManualRunErrorOccurred, Rec);
                                }
                                else
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ErrorOccurred, Rec);
                                }
                                break;
                        }
                    }
                    else
                    {
                        // else means there was not an autoloader update, so complete the process and write to logs
                        switch (iRealExitCode)
                        {
                            case 0:
                                if (m_bManualRun)
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ManualRunCacheUpdatedAndSuccess, Rec);
                                }
                                else
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.CacheUpdatedAndSuccess, Rec);
                                }
                                DeleteAutoloaderFiles(sWorkingDir);
                                break;
                            case 5:
                                if (m_bManualRun)
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ManualRunNoUpdatesNeeded, Rec);
                                }
                                else
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.NoUpdatesNeeded, Rec);
                                }
                                break;
                            case 3:
                                // Code 3 after a staged result of 5 is logged as no updates
                                // needed; after a staged result of 0 it is logged as cache updated
                                // with the autoloader still running.
                                if (ExitCode == 5)
                                {
                                    if (m_bManualRun)
                                    {
                                        WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ManualRunNoUpdatesNeeded, Rec);
                                    }
                                    else
                                    {
                                        WriteOutputToLogFiles(true, true, AutoloaderExitCodes.NoUpdatesNeeded, Rec);
                                    }
                                }
                                else
                                {
                                    if (m_bManualRun)
                                    {
                                        WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ManualRunCacheUpdatedAndAutoloaderRunning, Rec);
                                    }
                                    else
                                    {
                                        WriteOutputToLogFiles(true, true, AutoloaderExitCodes.CacheUpdatedAndAutoloaderRunning, Rec);
                                    }
                                }
                                break;
                            default:
                                if (m_bManualRun)
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ManualRunErrorOccurred, Rec);
                                }
                                else
                                {
                                    WriteOutputToLogFiles(true, true, AutoloaderExitCodes.ErrorOccurred, Rec);
                                }
                                break;
                        }
                    }

                    if (File.Exists(sWorkingDir + "\\PM_Lock"))
                        File.Delete(sWorkingDir + "\\PM_Lock");

                    if (!m_bSuppressParadigmSync &&
                        ((iRealExitCode != 1) &&
                        (iSubsequentExitCode != 1) &&
                        SharedFunctions.CanRunWithSyncParam(sWorkingDir)))
                    {
                        // if client supports and writes output, skip this part of the process for now, as there is no exit code check yet coded for client
                        WriteParadigmSync(Rec, sWorkingDir);
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }
            }

            /// <summary>
            /// Launches the client's autoloader or its updater from the client folder at
            /// below-normal priority and waits without limit, rewriting PM_Lock with the current
            /// time each minute. Returns the exit code, or -1 if launching or waiting failed.
            /// </summary>
            private int RunActualClientAutoloaderProcess(ClientConfig Rec, string WorkingDir, AutoloaderProcessType AutoloaderProcessType)
            {
                int iRealExitCode = -1;

                try
                {
                    FENMEROLaunchProcessParams oParams = ReturnArgsForAutoloader(Rec, m_oAdvOptions, true, AutoloaderProcessType);
                    oParams.LocationOfExecutable = WorkingDir;

                    FENMEROLaunchProcessResult oLaunchResults = FENMEROProcess.Launch(oParams);

                    using (Process oProcess = oLaunchResults.Process)
                    {
                        //Set the priority as low as possible
                        if (!oProcess.HasExited) oProcess.PriorityClass = ProcessPriorityClass.BelowNormal;

                        while (!oProcess.WaitForExit(MILLISECONDS_PER_MINUTE))
                        {
                            // Calling while loop wait to re-establish PM_Lock file to prevent service interuptions...

                            TextWriter tw = new StreamWriter(File.Open(WorkingDir + "\\PM_Lock", FileMode.Create));
                            tw.WriteLine(DateTime.Now.ToString(CultureInfo.InvariantCulture));
                            tw.Close();
                        }

                        iRealExitCode = oProcess.ExitCode;
                    }

                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }

                return iRealExitCode;
            }

            /// <summary>
            /// Removes the AutoloaderFiles folder under the client folder.
            /// </summary>
            private void DeleteAutoloaderFiles(string WorkingDir)
            {
                try
                {
                    if (Directory.Exists(WorkingDir + "\\AutoloaderFiles"))
                    {
                        Directory.Delete(WorkingDir + "\\AutoloaderFiles", true);
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex);

                    MainService.WriteRemoteError(ex);
                }
            }

            private void WriteOutputToLogFiles(bool ToPTSLog, bool ToRecentLog, AutoloaderExitCodes Code, ClientConfig Rec)
            {
                if (ToPTSLog)
                {
                    m_oPTSLog.Write(Code, Rec);
                }
                if (ToRecentLog)
                {
                    m_oRecentLog.Write(Code, Rec);
                }
            }

            private void WriteOutputToLogFiles(bool toPTSLog, bool toRecentLog, SyncAllInternalUsersExitCodes code, ClientConfig rec)
            {
                if (toPTSLog)
                {
                    m_oPTSLog.Write(code, rec);
                }
                if (toRecentLog)
                {
                    m_oRecentLog.Write(code, rec);
                }
            }

            /// <summary>
            /// Writes a file that will be picked up in Timer event to /sync users within a paradigm database. 
            /// This effectively syncs all internal database users within the Desk.Security.UserNames and
            /// ALUsers tables. 
            /// </summary>
            private void WriteParadigmSync(ClientConfig Rec, string WorkingDir)
            {
                // Writes a sync request as an encrypted SyncN.enc file in the install folder
                // holding the client folder, the user name and the password, one per line. If an
                // existing Sync*.enc file has the same bytes, nothing is written. Otherwise the
                // lowest free number is used: existing numbers 1, 2, 4 give 3, and 1, 2, 3 give 4.
                try
                {
                    StringBuilder sb = new StringBuilder();
                    sb.AppendLine(WorkingDir);
                    sb.AppendLine(Rec.UserName);
                    sb.AppendLine(Rec.Password);

                    byte[] bytes = new Encryption().Encrypt(sb.ToString());

                    List<int> indices = new List<int>();
                    foreach (string sFile in Directory.GetFiles(m_sAppPath, "Sync*.enc", SearchOption.TopDirectoryOnly))
                    {
                        byte[] bFileBytes = File.ReadAllBytes(sFile);

                        bool bEqual = (bytes.Length == bFileBytes.Length);

                        // there was an existing request for sync file already
                        if (bEqual)
                        {
                            for (int i = 0; i < bytes.Length; ++i)
                            {
                                if (bytes[i] != bFileBytes[i])
                                {
                                    bEqual = false;
                                    break;
                                }
                            }
                        }

                        if (bEqual)
                            return;

                        string sPath = Path.GetFileName(sFile);

                        // Sync.enc is 8 characters, so only longer names carry a number.
                        // Substring(4, length − 8) takes the digits, so Sync12.enc (length 10)
                        // gives the 2 characters 12.
                        if (sPath.Length > 8) // must have a number in "Sync.enc" after the prefix
                        {
                            string sTimeStamp = sPath.Substring("Sync".Length, sPath.Length - "Sync.enc".Length);
                            int iIndex;

                            if (int.TryParse(sTimeStamp, out iIndex))
                            {
                                indices.Add(iIndex);
                            }
                        }
                    }

                    // there wasn't an existing request for sync file, so write to available file

                    // sort to help determing next empty location
                    indices.Sort();

                    // find the next available file index for the sync file
                    // this will account for sync files being deleted 
                    //(ideally this will always just be n + 1, but there are rare exceptions, i.e.-) system clock changed)
                    int? iIndexToUse = null;
                    int iSize = indices.Count;
                    for (int i = 0; i < iSize; ++i)
                    {
                        if (indices[i] != i + 1)
                        {
                            iIndexToUse = i + 1;
                            break;
                        }
                    }

                    // When no gap is found, the next number after the count is used.
                    string sFilePath = m_sAppPath + @"\Sync" + (iIndexToUse ?? iSize + 1).ToString() + ".enc";

                    // write new sync file to AppPath
                    System.IO.File.WriteAllBytes(sFilePath, bytes);
                    SharedFunctions.SetFileSecurity(sFilePath);
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }
            }

            /// <summary>
            /// Run some logic that we know is security sensitive...
            /// </summary>
            /// <param name="Rec"></param>
            private void RunCustomLogic(ClientConfig Rec)
            {
                // Acts only when the first line of the client's version file differs from the
                // fixed version in the check. It downloads a zip into CustomLogic under the
                // install folder if one is not already there, unpacks it, and copies the unpacked
                // client files over the client folder. The client executable is first backed up to
                // a temporary copy. If replacing it or Autoloader.exe fails, the backup is put
                // back and nothing more is copied. The CustomLogic folder is deleted at the end.
                string sClientFolder = Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\"));
                try
                {
                    string sVersion = Rec.Location.Substring(0, Rec.Location.LastIndexOf("\\")) + "\\FENMERO_App.ver";
                    if (System.IO.File.Exists(sVersion))
                    {
                        string[] sVersions = System.IO.File.ReadAllLines(sVersion);
                        if (sVersions.Length > 0)
                        {
                            string sCurrentVersion = sVersions[0];
                            if (sCurrentVersion != @"3.5.3022.224")
                            {
                                string sBasePath = m_sAppPath + @"\CustomLogic";
                                if (!Directory.Exists(sBasePath))
                                {
                                    Directory.CreateDirectory(sBasePath);
                                }

                                string sFilePath1 = sBasePath + @"\Temp.zip";
                                if (!File.Exists(sFilePath1))
                                {
                                    System.Net.WebClient client = new System.Net.WebClient();
                                    client.DownloadFile(@"http://downloads.example/BaseCampWebServices/FenrofenClient.zip", sFilePath1);
                                }

                                string sFilePath2 = sBasePath + @"\CustomFiles";

                                if (File.Exists(sFilePath1))
                                {
                                    Licenser.LicenseKey = "YOUR-XCEED-ZIP-LICENSE-KEY";
                                    QuickZip.Unzip(sFilePath1, sFilePath2, true, true, true, new[] { "*" });
                                }

                                sFilePath2 = sFilePath2 + @"\WindsorClient";

                                if (System.IO.Directory.Exists(sFilePath2))
                                {
                                    bool bContinue1 = true;
                                    bool bSwapBack = false;
                                    try
                                    {
                                        System.IO.File.Copy(sClientFolder + @"\ParadigmPlus.exe", sClientFolder + @"\ParadigmPlus_tempcopy.exe", true);
                                    }
                                    catch
                                    {
                                        bContinue1 = false;
                                    }

                                    if (bContinue1)
                                    {
                                        bool bContinue2 = false;
                                        try
                                        {
                                            System.IO.File.Copy(sFilePath2 + @"\ParadigmPlus.exe", sClientFolder + @"\ParadigmPlus.exe", true);
                                            bSwapBack = true;

                                            System.IO.File.Copy(sFilePath2 + @"\Autoloader.exe", sClientFolder + @"\Autoloader.exe", true);
                                        }
                                        catch
                                        {
                                            if (bSwapBack)
                                            {
                                                System.IO.File.Copy(sClientFolder + @"\ParadigmPlus_tempcopy.exe", sClientFolder + @"\ParadigmPlus.exe", true);
                                            }

                                            bContinue2 = true;
                                        }

                                        // Reached only when both executables were replaced; the
                                        // remaining top-level files and a fixed set of
                                        // configurator and image subfolders are then copied,
                                        // overwriting.
                                        if (!bContinue2)
                                        {
                                            foreach (string sFile in System.IO.Directory.GetFiles(sFilePath2))
                                            {
                                                System.IO.File.Copy(sFile, sClientFolder + @"\" + sFile.Substring(sFile.LastIndexOf(@"\"), sFile.Length - sFile.LastIndexOf(@"\")), true);
                                            }

                                            string sFilePath;

                                            sFilePath = @"\configurators\LP\LP1";
                                            foreach (string sFile in System.IO.Directory.GetFiles(sFilePath2 + sFilePath))
                                            {
                                                System.IO.File.Copy(sFile, sClientFolder + sFilePath + @"\" +
                                                    sFile.Substring(sFile.LastIndexOf(@"\"), sFile.Length - sFile.LastIndexOf(@"\")), true);
                                            }

                                            sFilePath = @"\configurators\ML\ML1";
                                            foreach (string sFile in System.IO.Directory.GetFiles(sFilePath2 + sFilePath))
                                            {
                                                System.IO.File.Copy(sFile, sClientFolder + sFilePath + @"\" +
                                                    sFile.Substring(sFile.LastIndexOf(@"\"), sFile.Length - sFile.LastIndexOf(@"\")), true);
                                            }

                                            sFilePath = @"\configurators\NP\NP1";
                                            foreach (string sFile in System.IO.Directory.GetFiles(sFilePath2 + sFilePath))
                                            {
                                                System.IO.File.Copy(sFile, sClientFolder + sFilePath + @"\" +
                                                    sFile.Substring(sFile.LastIndexOf(@"\"), sFile.Length - sFile.LastIndexOf(@"\")), true);
                                            }

                                            sFilePath = @"\configurators\PP\PP1";
                                            foreach (string sFile in System.IO.Directory.GetFiles(sFilePath2 + sFilePath))
                                            {
                                                System.IO.File.Copy(sFile, sClientFolder + sFilePath + @"\" +
                                                    sFile.Substring(sFile.LastIndexOf(@"\"), sFile.Length - sFile.LastIndexOf(@"\")), true);
                                            }

                                            sFilePath = @"\configurators\PT\PT1";
                                            foreach (string sFile in System.IO.Directory.GetFiles(sFilePath2 + sFilePath))
                                            {
                                                System.IO.File.Copy(sFile, sClientFolder + sFilePath + @"\" +
                                                    sFile.Substring(sFile.LastIndexOf(@"\"), sFile.Length - sFile.LastIndexOf(@"\")), true);
                                            }

                                            sFilePath = @"\images";
                                            foreach (string sFile in System.IO.Directory.GetFiles(sFilePath2 + sFilePath))
                                            {
                                                System.IO.File.Copy(sFile, sClientFolder + sFilePath + @"\" +
                                                    sFile.Substring(sFile.LastIndexOf(@"\"), sFile.Length - sFile.LastIndexOf(@"\")), true);
                                            }
                                        }
                                    }
                                }

                                if (System.IO.Directory.Exists(sBasePath))
                                {
                                    System.IO.Directory.Delete(sBasePath, true);
                                }
                            }
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    DataAccess.WriteRemoteError(ex, true, m_gInstallGuid, m_oErrorLog, m_sWebServices);
                }

            }

            /// <summary>
            /// Asks the web service for the install's throttling limit and current count. The run
            /// is refused only when the call succeeds, the limit is zero or more, and the count has
            /// reached it; limit 3 with count 3 refuses, and a limit of -1 means no limit. A failed
            /// call or an error allows the run.
            /// </summary>
            private bool AllowToRun(ClientConfig Rec)
            {
                bool bAllowToRun = true;
                try
                {
                    //1. get values from webservice
                    int iThrottlingMax = -1;
                    int iThrottlingCurrent = -1;
                    ReturnCodes iReturnCode1 = DataAccess.CheckForThrottling(out iThrottlingMax, out iThrottlingCurrent, Rec, m_oErrorLog, m_sWebServices, m_gInstallGuid);
                    if (iReturnCode1 == ReturnCodes.Success)
                        if (iThrottlingMax >= 0)
                            if (iThrottlingCurrent >= iThrottlingMax)
                            {
                                return false;
                            }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }

                return bAllowToRun;
            }
        }

        /// <summary>
        /// Updates the service's own files from the web service. It compares local copies against
        /// the server list by length and MD5, fetches only the files that differ, and writes them
        /// to Updates. Helper executables and a few libraries are moved straight into the install
        /// folder; the remaining files are left for BaseCampUpgrader (service files) or the tray
        /// (tray-only files). Run returns true only when updated files were fetched and handled
        /// without error.
        /// </summary>
        private class clsUpdater
        {
            #region Member Variables

            private LogFile m_oErrorLog = null;
            private LogFile m_oUpdaterLog = null;
            private LogFile m_oDebugLog = null;
            private LogFile m_oPTSLog = null;
            private LogFile m_oRecentLog;

            private string m_sAppPath = string.Empty;
            private string m_sUpdatesPath = string.Empty;
            private string m_sUpdaterTempPath = string.Empty;
            private string m_sWebServices = string.Empty;
            private Guid m_gInstallGuid;
            private string m_sServiceVersion = string.Empty;
            private string m_sTrayVersion = string.Empty;

            #endregion

            #region Constructor

            public clsUpdater(LogFile PTSLog, LogFile RecentLog, LogFile ErrorLog, LogFile UpdaterLog, LogFile DebugLog,
                string AppPath, string WebServices, Guid InstallGuid)
            {
                m_oPTSLog = PTSLog;
                m_oRecentLog = RecentLog;
                m_oErrorLog = ErrorLog;
                m_oDebugLog = DebugLog;
                m_oUpdaterLog = UpdaterLog;
                m_sAppPath = AppPath;
                m_sUpdatesPath = AppPath + "\\Updates";
                m_sUpdaterTempPath = AppPath + "\\UpdaterTemp";
                m_sWebServices = WebServices;
                m_gInstallGuid = InstallGuid;
            }

            #endregion

            #region Public Methods

            public bool Run()
            {
                bool bReturn = false;
                try
                {
                    ReadVersionInfo();

                    bReturn = GetFiles();
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }

                return bReturn;
            }

            #endregion

            #region Private Methods

            /// <summary>
            /// Makes two web calls: the first gets the list for comparison, the second only the
            /// needed files with their data. UpdaterTemp is removed after a successful first call.
            /// Connection failures are logged under a client record named Base Camp or Upgrader.
            /// </summary>
            private bool GetFiles()
            {
                bool bReturnCode = false;

                List<string> FilesNeeded = new List<string>();
                try
                {
                    BaseCampFileList bcFileList = new BaseCampFileList();
                    ReturnCodes iReturnCode = ReturnCodes.NetworkProblems;
                    iReturnCode = DataAccess.GetBaseCampFileList(bcFileList, true, null, m_oErrorLog, m_gInstallGuid, m_sWebServices, m_sServiceVersion, m_sTrayVersion);

                    if (iReturnCode != ReturnCodes.Success)
                    {
                        m_oErrorLog.Write("ReturnCode from WebService: " + iReturnCode);
                        ClientConfig clientConfig = new ClientConfig();
                        clientConfig.ClientName = "Base Camp";
                        clientConfig.UserName = "Base Camp";
                        clientConfig.Location = "Base Camp";
                        m_oPTSLog.Write(AutoloaderExitCodes.CannotConnectToServer, clientConfig);
                        m_oRecentLog.Write(AutoloaderExitCodes.CannotConnectToServer, clientConfig);
                    }
                    else
                    {
                        CopyFilesToTempDir(bcFileList);
                        GetFilesNeeded(bcFileList, ref FilesNeeded);

                        if (FilesNeeded.Count > 0)
                            m_oUpdaterLog.Write("Files to be updated: " + FilesNeeded.Count);

                        if (FilesNeeded.Count > 0)
                        {
                            // Get the files needed only
                            bcFileList = new BaseCampFileList();
                            ReturnCodes iReturnCode1 = DataAccess.GetBaseCampFileList(bcFileList, false, FilesNeeded.ToArray(), m_oErrorLog,
                                m_gInstallGuid, m_sWebServices, m_sServiceVersion, m_sTrayVersion);

                            if (iReturnCode1 != ReturnCodes.Success)
                            {
                                m_oErrorLog.Write("ReturnCode from WebService: " + iReturnCode1);
                                ClientConfig clientConfig = new ClientConfig();
                                clientConfig.ClientName = "Upgrader";
                                clientConfig.UserName = "Local";
                                clientConfig.Location = "Upgrader";
                                m_oPTSLog.Write(AutoloaderExitCodes.CannotConnectToServer, clientConfig);
                                m_oRecentLog.Write(AutoloaderExitCodes.CannotConnectToServer, clientConfig);
                            }
                            else
                            {
                                bReturnCode = GetUpdatedFilesAndRunUpdater(bcFileList);
                            }
                        }

                        if (Directory.Exists(m_sUpdaterTempPath))
                            Directory.Delete(m_sUpdaterTempPath, true);
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }

                return bReturnCode;
            }

            /// <summary>
            /// Copies each listed file that exists in the install folder into a freshly created
            /// UpdaterTemp, where GetFilesNeeded hashes them. Names that would leave either folder
            /// are skipped.
            /// </summary>
            private void CopyFilesToTempDir(BaseCampFileList List)
            {
                try
                {
                    if (Directory.Exists(m_sUpdaterTempPath))
                        Directory.Delete(m_sUpdaterTempPath, true);

                    Directory.CreateDirectory(m_sUpdaterTempPath);

                    foreach (BaseCampFile bcRec in List)
                    {
                        if (IsPathInsideFolder(m_sAppPath, m_sAppPath + bcRec.FileName)
                            && IsPathInsideFolder(m_sUpdaterTempPath, m_sUpdaterTempPath + bcRec.FileName)
                            && File.Exists(m_sAppPath + bcRec.FileName))
                        {
                            File.Copy(m_sAppPath + bcRec.FileName, m_sUpdaterTempPath + bcRec.FileName);
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }
            }

            /// <summary>
            /// A file is needed when it is missing from UpdaterTemp, when its length differs, when
            /// its hash length differs, or when any hash byte differs from the server's. Only files
            /// that CopyFilesToTempDir copied exist there, so names it skipped count as missing.
            /// </summary>
            private void GetFilesNeeded(BaseCampFileList List, ref List<string> FilesNeeded)
            {
                try
                {
                    foreach (BaseCampFile bcRec in List)
                    {
                        //	If yes, then continue to 2. If no, add file needed to list, next.
                        if (!(File.Exists(m_sUpdaterTempPath + bcRec.FileName)))
                        {
                            FilesNeeded.Add(bcRec.FileName);
                        }
                        else
                        {
                            System.IO.FileInfo LocalFile = new System.IO.FileInfo(m_sUpdaterTempPath + bcRec.FileName);
                            System.Security.Cryptography.MD5 MD5Checker = new System.Security.Cryptography.MD5CryptoServiceProvider();
                            byte[] CompareHash = null;
                            using (Stream stream = File.OpenRead(m_sUpdaterTempPath + bcRec.FileName))
                            {
                                CompareHash = MD5Checker.ComputeHash(stream);
                            }

                            //	Check data (filesize, hashcount, hash[n=0] )
                            //	If all match than continue to 3. but if any fails then queue update needed,
                            //	because is not a match. next.
                            if (bcRec.FileLength != LocalFile.Length)
                            {
                                FilesNeeded.Add(bcRec.FileName);
                            }
                            else if (bcRec.FileHash.Length != CompareHash.Length)
                            {
                                FilesNeeded.Add(bcRec.FileName);
                            }
                            else
                            {
                                byte[] WebFileHash = bcRec.FileHash;
                                for (int i = 0; i <= (bcRec.FileHash.Length - 1); i++)
                                {
                                    if (!(WebFileHash[i] == CompareHash[i]))
                                    {
                                        FilesNeeded.Add(bcRec.FileName);
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }
            }

            /// <summary>
            /// Writes every fetched file into a freshly created Updates folder, skipping names that
            /// would leave it. The upgrader, restarter, safety-net tool, the user guide and two
            /// Xceed libraries are moved to the install folder at once. The built-in Users group
            /// then gets read/execute on Updates and full control of BaseCampTray.exe. If no files
            /// remain, the folder is deleted.
            /// </summary>
            private bool GetUpdatedFilesAndRunUpdater(BaseCampFileList List)
            {
                bool bReturn = true;

                try
                {
                    // The built-in Users group SID, used by the access rules below.
                    SecurityIdentifier oSID = new SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, null);

                    if (Directory.Exists(m_sUpdatesPath)) Directory.Delete(m_sUpdatesPath, true);
                    Directory.CreateDirectory(m_sUpdatesPath);

                    //save all files in BaseCampFileList to Updates directory
                    foreach (BaseCampFile bcRec in List)
                    {
                        m_oUpdaterLog.Write(bcRec.FileName);
                        if (!IsPathInsideFolder(m_sUpdatesPath, m_sUpdatesPath + bcRec.FileName))
                        {
                            m_oErrorLog.Write("Invalid update file name: " + bcRec.FileName);
                            continue;
                        }
                        BinaryWriter writer = new BinaryWriter(File.Open(m_sUpdatesPath + bcRec.FileName, FileMode.Create));
                        writer.Write(bcRec.FileData);
                        writer.Close();
                    }
                    if (File.Exists(m_sUpdatesPath + "\\BaseCampUpgrader.exe"))
                    {
                        File.Copy(m_sUpdatesPath + "\\BaseCampUpgrader.exe", m_sAppPath + "\\BaseCampUpgrader.exe", true);
                        File.Delete(m_sUpdatesPath + "\\BaseCampUpgrader.exe");
                    }
                    if (File.Exists(m_sUpdatesPath + "\\BaseCampServiceRestarter.exe"))
                    {
                        File.Copy(m_sUpdatesPath + "\\BaseCampServiceRestarter.exe", m_sAppPath + "\\BaseCampServiceRestarter.exe", true);
                        File.Delete(m_sUpdatesPath + "\\BaseCampServiceRestarter.exe");
                    }
                    if (File.Exists(m_sUpdatesPath + "\\BaseCampSafetyNet.exe"))
                    {
                        File.Copy(m_sUpdatesPath + "\\BaseCampSafetyNet.exe", m_sAppPath + "\\BaseCampSafetyNet.exe", true);
                        File.Delete(m_sUpdatesPath + "\\BaseCampSafetyNet.exe");
                    }
                    if (File.Exists(m_sUpdatesPath + "\\Base Camp for End Users.pdf"))
                    {
                        File.Copy(m_sUpdatesPath + "\\Base Camp for End Users.pdf", m_sAppPath + "\\Base Camp for End Users.pdf", true);
                        File.Delete(m_sUpdatesPath + "\\Base Camp for End Users.pdf");
                    }
                    if (File.Exists(m_sUpdatesPath + "\\Xceed.Zip.dll"))
                    {
                        File.Copy(m_sUpdatesPath + "\\Xceed.Zip.dll", m_sAppPath + "\\Xceed.Zip.dll", true);
                        File.Delete(m_sUpdatesPath + "\\Xceed.Zip.dll");
                    }
                    if (File.Exists(m_sUpdatesPath + "\\Xceed.FileSystem.dll"))
                    {
                        File.Copy(m_sUpdatesPath + "\\Xceed.FileSystem.dll", m_sAppPath + "\\Xceed.FileSystem.dll", true);
                        File.Delete(m_sUpdatesPath + "\\Xceed.FileSystem.dll");
                    }

                    DirectorySecurity oDS = Directory.GetAccessControl(m_sUpdatesPath);
                    oDS.AddAccessRule(new FileSystemAccessRule(oSID, FileSystemRights.ReadAndExecute, AccessControlType.Allow));
                    Directory.SetAccessControl(m_sUpdatesPath, oDS);

                    FileSecurity oFS = File.GetAccessControl(m_sAppPath + "\\BaseCampTray.exe");
                    oFS.AddAccessRule(new FileSystemAccessRule(oSID, FileSystemRights.FullControl, AccessControlType.Allow));
                    File.SetAccessControl(m_sAppPath + "\\BaseCampTray.exe", oFS);

                    // Create a list of all of the updated files to see if an upgrade is needed
                    List<string> oAllFiles = new List<string>(Directory.GetFiles(m_sUpdatesPath));
                    //if this list is empty, then the client was just repaired.
                    //clean out the Updates directory and return
                    if (oAllFiles.Count == 0)
                    {
                        Directory.Delete(m_sUpdatesPath, true);
                    }

                    else
                    {

                        List<string> oFilesToFind = new List<string>();
                        oFilesToFind.Add("\\BaseCampService.exe");
                        oFilesToFind.Add("\\Xceed.Compression.dll");
                        oFilesToFind.Add("\\BaseCampService.ver");

                        List<string> oFilesToFindTray = new List<string>();
                        oFilesToFindTray.Add("\\BaseCampTray.exe");
                        oFilesToFindTray.Add("\\BaseCampTray.ver");

                        // Service files take priority: if any is present, the upgrader is started
                        // with the Service argument and no tray marker is written here.
                        if (HasUpdates(oAllFiles, oFilesToFind))
                        {
                            if (File.Exists(m_sAppPath + "\\BaseCampUpgrader.exe"))
                            {
                                ProcessStartInfo oProcInfo = new ProcessStartInfo();
                                oProcInfo.Arguments = "Service";
                                oProcInfo.FileName = m_sAppPath + "\\BaseCampUpgrader.exe";
                                Process.Start(oProcInfo);
                            }
                        }
                        else
                        {
                            if (HasUpdates(oAllFiles, oFilesToFindTray))
                            {
                                FileStream oUpdatesReady = File.Create(m_sUpdatesPath + "\\UpdatesAreReady");
                                oUpdatesReady.Close();
                            }
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                    bReturn = false;
                }

                return bReturn;
            }

            /// <summary>
            /// True if any file's name, taken with its leading backslash and compared
            /// case-sensitively, equals one of the wanted names. For example,
            /// C:\App\Updates\BaseCampTray.exe gives \BaseCampTray.exe, which matches the tray
            /// list.
            /// </summary>
            private bool HasUpdates(List<string> oAllFiles, List<string> oFilesToFind)
            {
                bool bReturn = false;

                try
                {
                    foreach (string foundFile in oAllFiles)
                    {
                        foreach (string lookForFile in oFilesToFind)
                        {
                            if (foundFile.Substring(foundFile.LastIndexOf("\\"), foundFile.Length - foundFile.LastIndexOf("\\")) == lookForFile)
                            {
                                bReturn = true;
                            }
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                    bReturn = false;
                }

                return bReturn;
            }

            /// <summary>
            /// Reads the version text, including any trailing line break, as written by
            /// WritePublishVersionInfo. Missing files leave empty strings.
            /// </summary>
            private void ReadVersionInfo()
            {
                try
                {
                    if (File.Exists(m_sAppPath + "\\Service.ver"))
                    {
                        m_sServiceVersion = File.ReadAllText(m_sAppPath + "\\Service.ver");
                    }
                    if (File.Exists(m_sAppPath + "\\Tray.ver"))
                    {
                        m_sTrayVersion = File.ReadAllText(m_sAppPath + "\\Tray.ver");
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }
            }

            #endregion

        }

        /// <summary>
        /// Runs a full disk search for client executables on a lowest-priority thread and merges
        /// its hits into the list passed in, case-insensitively and without duplicates. The caller
        /// then reads that same list.
        /// </summary>
        private class clsAutoFind
        {
            private LogFile m_oErrorLog = null;
            private LogFile m_oRecentLog = null;
            private LogFile m_oDebugLog = null;
            private string m_sAppPath = string.Empty;
            private DirSearch m_oThreadedSearchClass = null;
            private BaseCampAppInfo m_oBCInfo = null;
            private List<string> m_oExecutableLocations = null;

            public clsAutoFind(LogFile ErrorLog, LogFile RecentLog, LogFile DebugLog, string AppPath, BaseCampAppInfo BCInfo, List<string> ExecutableLocations)
            {
                m_oErrorLog = ErrorLog;
                m_oRecentLog = RecentLog;
                m_oDebugLog = DebugLog;
                m_sAppPath = AppPath;
                m_oBCInfo = BCInfo;
                m_oExecutableLocations = ExecutableLocations;
                m_oThreadedSearchClass = new DirSearch(false, m_oErrorLog, BCInfo, m_sAppPath);
            }

            /// <summary>
            /// Blocks the caller, polling once a second until the search thread ends. Hits are
            /// merged only if the search was not stopped. CompletedSuccessfully is true whenever no
            /// exception occurred, even after a stop.
            /// </summary>
            public void Run(out bool CompletedSuccessfully)
            {
                CompletedSuccessfully = false;
                try
                {
                    // A new search object replaces the one made in the constructor, so OnStop acts
                    // on the search that is actually running.
                    m_oThreadedSearchClass = new DirSearch(false, m_oErrorLog, m_oBCInfo, m_sAppPath);

                    System.Threading.Thread oSearchThread = new System.Threading.Thread(m_oThreadedSearchClass.Run);
                    oSearchThread.Priority = ThreadPriority.Lowest;
                    oSearchThread.Start();

                    while (oSearchThread.IsAlive)
                        Thread.Sleep(MILLISECONDS_PER_SECOND);

                    if (!m_oThreadedSearchClass.WasStopped)
                    {
                        foreach (string sExeLocation in m_oThreadedSearchClass.ClientFiles)
                        {
                            bool bFound = false;
                            foreach (string sLoopFileName in m_oExecutableLocations)
                            {
                                if (sLoopFileName.Equals(sExeLocation, StringComparison.OrdinalIgnoreCase))
                                {
                                    bFound = true;
                                    break;
                                }
                            }
                            if (!bFound)
                            {
                                m_oExecutableLocations.Add(sExeLocation);
                            }
                        }
                    }

                    CompletedSuccessfully = true;
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }
            }

            public void OnStop()
            {
                m_oThreadedSearchClass.Stop();
            }
        }

        /// <summary>
        /// Starts BaseCampServiceRestarter.exe when a RestartService flag file exists in the
        /// install folder; the flag file itself is left in place.
        /// </summary>
        private class clsRestart
        {
            private LogFile m_oErrorLog = null;
            private LogFile m_oDebugLog = null;
            private string m_sAppPath = string.Empty;

            public clsRestart(LogFile ErrorLog, LogFile DebugLog, string AppPath)
            {
                m_oErrorLog = ErrorLog;
                m_oDebugLog = DebugLog;
                m_sAppPath = AppPath;
            }

            public void Run()
            {
                try
                {
                    //RestartService
                    if (File.Exists(m_sAppPath + "\\RestartService"))
                    {
                        if (File.Exists(m_sAppPath + "\\BaseCampServiceRestarter.exe"))
                        {
                            ProcessStartInfo oProcInfo = new ProcessStartInfo(m_sAppPath + "\\BaseCampServiceRestarter.exe");
                            Process.Start(oProcInfo);
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }

            }
        }

        /// <summary>
        /// Deletes the RepairBaseCamp flag before starting BaseCampSafetyNet.exe, so each flag
        /// triggers one start. If the safety-net tool is missing, the flag is left in place.
        /// </summary>
        private class clsRepair
        {
            private LogFile m_oErrorLog = null;
            private LogFile m_oDebugLog = null;
            private string m_sAppPath = string.Empty;

            public clsRepair(LogFile ErrorLog, LogFile DebugLog, string AppPath)
            {
                m_oErrorLog = ErrorLog;
                m_oDebugLog = DebugLog;
                m_sAppPath = AppPath;
            }

            public void Run()
            {
                try
                {
                    //RepairBaseCamp
                    if (File.Exists(m_sAppPath + "\\RepairBaseCamp"))
                    {
                        if (File.Exists(m_sAppPath + "\\BaseCampSafetyNet.exe"))
                        {
                            File.Delete(m_sAppPath + "\\RepairBaseCamp");

                            ProcessStartInfo oProcInfo = new ProcessStartInfo(m_sAppPath + "\\BaseCampSafetyNet.exe");
                            Process.Start(oProcInfo);
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex.Message, ex.Source, ex.StackTrace);

                    MainService.WriteRemoteError(ex);
                }

            }
        }

        /// <summary>
        /// Runs the integration framework with the Run argument and waits for it to exit, but only
        /// while the local license file reports a license.
        /// </summary>
        private class clsProcessIntegrations
        {
            private string m_sIntegrationPath;
            private LogFile m_oErrorLog;

            public clsProcessIntegrations(string AppPath, LogFile ErrorLog)
            {
                m_sIntegrationPath = System.IO.Path.Combine(AppPath, "Integration");
                m_oErrorLog = ErrorLog;
            }

            public void Run()
            {
                using (Process oIntegrationFramework = new Process())
                {
                    try
                    {
                        if (!ValidateLicense()) return;

                        string sFile = System.IO.Path.Combine(m_sIntegrationPath, "BaseCampIntegrationFramework");

                        oIntegrationFramework.StartInfo.FileName = sFile;
                        oIntegrationFramework.StartInfo.Arguments = "Run";

                        oIntegrationFramework.Start();

                        if (!oIntegrationFramework.HasExited)
                            oIntegrationFramework.PriorityClass = ProcessPriorityClass.BelowNormal;

                        oIntegrationFramework.WaitForExit();
                    }
                    catch (System.Exception ex)
                    {
                        m_oErrorLog.Write(ex);

                        MainService.WriteRemoteError(ex);
                    }
                }
            }

            private bool ValidateLicense()
            {
                BaseCampIntegrationLicense oCurrentLicx = new BaseCampIntegrationLicense();
                oCurrentLicx.LoadFromConfig(System.IO.Path.Combine(m_sIntegrationPath, "IntegrationLicx.config.enc"));
                return oCurrentLicx.Licensed;
            }
        }

        /// <summary>
        /// Keeps the Integration folder in line with the web service. With a valid remote license
        /// (a name and at least one licensed user), it saves the license locally if it differs and
        /// downloads files that are missing or have a changed version. Without one, it deletes the
        /// whole folder. Web errors are raised as exceptions and caught in Run.
        /// </summary>
        private class clsIntegrationUpdater
        {
            private LogFile m_oErrorLog;
            private LogFile m_oUpdateLog;
            private string m_sAppPath;
            private string m_sIntegrationPath;
            private string m_sWebServices;
            private Guid m_gInstallGuid;

            public clsIntegrationUpdater(LogFile ErrorLog, LogFile UpdateLog, string AppPath, string WebServices, Guid InstallGuid)
            {
                m_oErrorLog = ErrorLog;
                m_oUpdateLog = UpdateLog;
                m_sAppPath = AppPath;
                m_sIntegrationPath = System.IO.Path.Combine(AppPath, "Integration");
                m_sWebServices = WebServices;
                m_gInstallGuid = InstallGuid;
            }

            public void Run()
            {
                try
                {
                    if (HasIntegrationLicense())
                        CheckForUpdates();
                    else
                        RemoveIntegration();
                }
                catch (System.Exception ex)
                {
                    m_oErrorLog.Write(ex);

                    MainService.WriteRemoteError(ex);
                }
            }

            /// <summary>
            /// The local license file is rewritten only when the remote license does not equal it,
            /// and the folder is created first if needed.
            /// </summary>
            private bool HasIntegrationLicense()
            {
                BaseCampIntegrationLicense oRemoteIntLicense = RetrieveIntegrationLicense();

                //a license is only good if it has an integration name and at least 1 license
                if (string.IsNullOrEmpty(oRemoteIntLicense.IntegrationName) || oRemoteIntLicense.LicensedUsers == 0)
                    return false; //no license
                else
                {
                    //look for existing local license
                    string sFile = System.IO.Path.Combine(m_sIntegrationPath, "IntegrationLicx.config.enc");
                    BaseCampIntegrationLicense oLocalLicense = new BaseCampIntegrationLicense();

                    if (!System.IO.Directory.Exists(m_sIntegrationPath))
                    {
                        System.IO.Directory.CreateDirectory(m_sIntegrationPath);
                        SharedFunctions.SetDirSecurity(m_sIntegrationPath);
                    }

                    if (System.IO.File.Exists(sFile))
                        oLocalLicense.LoadFromConfig(sFile);

                    // if remote license is different from local license, update local license
                    if (!oRemoteIntLicense.Equals(oLocalLicense))
                        oRemoteIntLicense.WriteConfig(sFile);

                    return true;
                }
            }

            /// <summary>
            /// The local list is the server list cached after the last update, so a version change
            /// shows up as a difference between the two lists. The cache is rewritten only when
            /// files were needed.
            /// </summary>
            private void CheckForUpdates()
            {
                // integration files that we have installed locally
                string sFile = System.IO.Path.Combine(m_sIntegrationPath, "IntegrationFiles.config.enc");
                BaseCampIntegrationFileList oLocalIntFiles = new BaseCampIntegrationFileList();
                if (System.IO.File.Exists(sFile))
                    oLocalIntFiles.LoadFromConfig(sFile);

                // file information from server
                BaseCampIntegrationFileList oRemoteIntFiles = RetrieveIntegrationFiles();

                //compare local to server
                string[] filesNeeded = CompareIntegrationFiles(oLocalIntFiles, oRemoteIntFiles);

                if (filesNeeded.Length > 0)
                {
                    m_oUpdateLog.Write("Files to be updated: " + filesNeeded.Length);

                    //get needed files
                    BaseCampIntegrationFileList oNeededFiles = RetrieveIntegrationFiles(filesNeeded);

                    UpdateFiles(oNeededFiles);

                    // cache the server side list of files.
                    oRemoteIntFiles.WriteConfig(sFile);
                }
            }

            /// <summary>
            /// Each file is deleted first, with retries, and then written. A file that cannot be
            /// deleted within the retry limit is logged and left as it is. Names that resolve
            /// outside the Integration folder are skipped.
            /// </summary>
            private void UpdateFiles(BaseCampIntegrationFileList IntegrationFiles)
            {
                SecurityIdentifier oSID = new SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, null);

                //make sure the directory exists
                if (!System.IO.Directory.Exists(m_sIntegrationPath))
                    System.IO.Directory.CreateDirectory(m_sIntegrationPath);

                foreach (BaseCampIntegrationFile fileToUpdate in IntegrationFiles)
                {
                    m_oUpdateLog.Write(fileToUpdate.FileName);

                    // retrieve destination file
                    FileInfo oFileInfo = new FileInfo(System.IO.Path.Combine(m_sIntegrationPath, fileToUpdate.FileName));

                    if (!IsPathInsideFolder(m_sIntegrationPath, oFileInfo.FullName))
                    {
                        m_oErrorLog.Write("Invalid integration file name: " + fileToUpdate.FileName);
                        continue;
                    }

                    if (CleanUpFile(oFileInfo))
                    {
                        //save file to file system
                        BinaryWriter writer = new BinaryWriter(oFileInfo.Open(FileMode.Create));
                        writer.Write(fileToUpdate.FileData);
                        writer.Close();
                    }
                    else
                        m_oErrorLog.Write("Unable to delete file :" + oFileInfo.FullName);
                }
            }

            /// <summary>
            /// Tries to delete up to 30 times, one second apart. FileInfo.Delete does not throw for
            /// a missing file, so a file that does not exist yet counts as deleted at once.
            /// </summary>
            private bool CleanUpFile(FileInfo FileToCleanUp)
            {
                bool bIsFileDeleted = false;

                int retryCount = 0;
                while (retryCount < CLEAN_UP_ITERATIONS)
                {
                    try
                    {
                        FileToCleanUp.Delete();
                        bIsFileDeleted = true;
                    }
                    catch
                    {
                        Thread.Sleep(MILLISECONDS_PER_SECOND);
                    }
                    if (bIsFileDeleted)
                    {
                        break;
                    }
                    retryCount++;
                }

                return bIsFileDeleted;
            }

            /// <summary>
            /// Deletes the Integration folder, retrying for about 30 seconds while it cannot be
            /// removed. A folder that is already gone ends the loop at once.
            /// </summary>
            private void RemoveIntegration()
            {
                bool bIsUninstalled = false;
                int retryCount = 0;
                while (retryCount < CLEAN_UP_ITERATIONS)
                {
                    try
                    {
                        if (Directory.Exists(m_sIntegrationPath))
                        {
                            System.IO.Directory.Delete(m_sIntegrationPath, true);
                            bIsUninstalled = true;
                        }
                        else
                        {
                            bIsUninstalled = true;
                        }
                    }
                    catch
                    {
                        Thread.Sleep(MILLISECONDS_PER_SECOND);
                    }
                    if (bIsUninstalled)
                    {
                        break;
                    }
                    retryCount++;
                }
            }

            /// <summary>
            /// A non-success return is turned into an exception so that Run stops and logs it.
            /// </summary>
            private BaseCampIntegrationLicense RetrieveIntegrationLicense()
            {
                BaseCampIntegrationLicense BCIntLic = new BaseCampIntegrationLicense();
                ReturnCodes iReturnCode = ReturnCodes.NetworkProblems;

                // This function will return a default instance of the license even when we receive unqualified rows from Base Camp.
                iReturnCode = DataAccess.GetBaseCampIntegrationLicense(ref BCIntLic, m_oErrorLog, m_gInstallGuid, m_sWebServices);

                if (iReturnCode != ReturnCodes.Success)
                    throw new Exception("An error occurred while retrieving the integration license from the WebService: " + iReturnCode);

                return BCIntLic;
            }

            private BaseCampIntegrationFileList RetrieveIntegrationFiles()
            {
                return RetrieveIntegrationFiles(true, null);
            }

            private BaseCampIntegrationFileList RetrieveIntegrationFiles(string[] FilesNeeded)
            {
                return RetrieveIntegrationFiles(false, FilesNeeded);
            }

            private BaseCampIntegrationFileList RetrieveIntegrationFiles(bool ForCompare, string[] FilesNeeded)
            {
                BaseCampIntegrationFileList bcFileList = new BaseCampIntegrationFileList();
                ReturnCodes iReturnCode = ReturnCodes.NetworkProblems;
                iReturnCode = DataAccess.GetBaseCampIntegrationFileList(ref bcFileList, ForCompare, FilesNeeded, m_oErrorLog, m_gInstallGuid, m_sWebServices);

                if (iReturnCode != ReturnCodes.Success)
                    throw new Exception("An error occurred when retrieving integration files from the WebService: " + iReturnCode);

                return bcFileList;
            }

            /// <summary>
            /// Lists remote files that are missing on disk, absent from the local cache, or cached
            /// with a different version. For example, a cached version 1 against a remote version 2
            /// is needed.
            /// </summary>
            private string[] CompareIntegrationFiles(BaseCampIntegrationFileList LocalFiles, BaseCampIntegrationFileList RemoteFiles)
            {
                List<string> oFilesNeeded = new List<string>();

                foreach (BaseCampIntegrationFile fileRecord in RemoteFiles)
                {
                    //File Exists?
                    if (!File.Exists(System.IO.Path.Combine(m_sIntegrationPath, fileRecord.FileName)))
                    {
                        oFilesNeeded.Add(fileRecord.FileName);
                    }
                    else
                    {
                        //check filename and version
                        int index = LocalFiles.FindFile(fileRecord.FileName);

                        if (index != -1)
                        {
                            if (LocalFiles[index].FileVersion != fileRecord.FileVersion)
                                oFilesNeeded.Add(fileRecord.FileName);
                            else
                            {
                                //file and version are a match; no update needed at this time
                            }
                        }
                        else// file not found matching name, add to list
                        {
                            oFilesNeeded.Add(fileRecord.FileName);
                        }
                    }
                }

                return oFilesNeeded.ToArray();
            }
        }
        #endregion

        /// <summary>
        /// Plain record of one native image service's WMI properties, filled in
        /// CanGenerateNativeImages.
        /// </summary>
        class NGENService
        {
            public string DisplayName;
            public string ServiceName;
            public string StartMode;
            public string State;
        }
    }
}
