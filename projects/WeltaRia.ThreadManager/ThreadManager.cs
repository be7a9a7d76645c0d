/*
 * Creates, starts, stops and aborts the application's background worker threads, and passes their
 * events on to this class's own subscribers. Initialize must run before CreateAllThreads. It
 * chooses the message data access by user kind and builds the work objects that CreateAllThreads
 * later hands to its thread controllers. CreateAllThreads builds each thread from configuration
 * and security checks but starts none, returning a flag set of what it built. StartThreads then
 * starts only the built threads whose flags the caller passes. Each Stop or Abort method detaches
 * handlers, disposes the thread and nulls its field, so later calls find nothing left to release.
 */
using System;
using System.Threading;
using ZALDETIA.ApplicationObject;
using ZALDETIA.CallOldParadigm;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.TerminalServer;
using ZALDETIA.IDataAccess;
using WeltaRia.DaltaRix.Messages;
using WeltaRia.ZALDETIAMessageManager;
using WeltaRia.Log;
using WeltaRia.ProgrammingPoints;
using WeltaRia.FENMEROMaintenanceWatcher;
using DataAccess = WeltaRia.DaltaRix.LocalDataAccess;

namespace WeltaRia.ThreadManager
{
    public class ThreadManager
    {
        #region Delegates

        /// <summary>
        /// Delegate types whose signatures match the worker threads' events, so each private relay
        /// handler near the end of the class can pass its arguments unchanged to the matching
        /// public event below.
        /// </summary>
        public delegate void OnSetMessageBatchMode(bool BatchOn);
        public delegate void OnFinishProjectFolderUpdate(int ModeCode);
        public delegate void OnDownloadQuote(Guid gQuoteID, bool SuppressMessage, bool LoadAllLines, bool UseQuoteCache, bool suppressErrorMessage);
        public delegate void OnRecieveMessageHandler(bool RefreshLineItemControl, Guid QuoteID);
        public delegate void OnRecieveCertifiedMessage(Guid QuoteID);
        public delegate void OnRecieveOrderAck(Guid QuoteID);
        public delegate void OnMessageCount(int MessageCount);
        public delegate void OnContactsChanged(object sender, EventArgs e);
        #endregion

        /// <summary>
        /// These events are raised only from the relay handlers, synchronously and on whatever
        /// thread raised the worker's original event, not on the thread that created this manager.
        /// </summary>
        public event WeltaRia.DaltaRix.Messages.RetrievesDownloadProgressCallback RetrieveDownloadProgressCallback;
        public event ThreadManager.OnFinishProjectFolderUpdate FinishProjectFolderUpdate;
        public event ThreadManager.OnSetMessageBatchMode SetMessageBatchMode;
        public event ThreadManager.OnMessageCount MessageCount;
        public event ThreadManager.OnRecieveMessageHandler RecieveMessage;
        public event ThreadManager.OnRecieveCertifiedMessage RecieveCertifiedMessage;
        public event ThreadManager.OnRecieveOrderAck RecieveOrderAckMessage;
        public event ThreadManager.OnContactsChanged ContactsChanged;
        public event ThreadManager.OnDownloadQuote DownloadQuote;
        public event UpdateArchiveRestoreError UpdateArchiveRestoreError;

        /// <summary>
        /// Millisecond units: MINUTE is 60000 and HOUR is 3600000, so 24 * HOUR is 86400000, which
        /// still fits in an int.
        /// </summary>
        const int SECOND = 1000;
        const int MINUTE = 60 * SECOND;
        const int HOUR = 60 * MINUTE;

        /// <summary>
        /// Default intervals in milliseconds that are passed to the worker thread constructors in
        /// CreateAllThreads.
        /// </summary>
        const int ProcessThreadTime = 15000; // 15 seconds
        const int DownloadThreadTime = 60000; // 1 minute
        const int MessageCountThreadTime = 5000; // 5 seconds
        /// <summary>
        /// Not const because Initialize overwrites it from AppConfig.UploadQuoteThreadTime; the
        /// 30000 default would only reach an upload thread created before Initialize.
        /// </summary>
        private int UploadQuoteThreadTime = 30000; // 30 second
        /// <summary>
        /// Used as the performance data interval, and also as the process-message and unread-count
        /// intervals for a manufacturer user with remoting enabled.
        /// </summary>
        const int m_iPerformanceDataMS = 60000;  //1 minute
        /// <summary>
        /// Passed to DeleteExternalQuotesThread alongside the separate synchronize interval
        /// computed in CreateAllThreads.
        /// </summary>
        const int m_iDeleteExternalQuotesThreadMS = 24 * HOUR;        // 24 Hours

        AProgrammingPoints m_oProgrammingPoints;
        /// <summary>
        /// Copied onto an upload thread only when CreateUploadQuoteThread builds it, so setting
        /// this later does not reach an existing upload thread until
        /// CreateAndStartUploadQuoteThread replaces that thread.
        /// </summary>
        public IContactSyncable ContactSyncObject { get; set; }

        /// <summary>
        /// Each worker field stays null unless CreateAllThreads (or CreateAndStartUploadQuoteThread
        /// for the upload thread) built it. Its Stop or Abort method sets it back to null, and
        /// every use below checks for null first.
        /// </summary>
        private DownloadMessagesThread mtDownloadMessages;
        private PerformanceDataThread m_oPerformanceData;
        private ProcessMessageThread mtProcessMessages;
        private DisplayUnreadMessageCountThread mtDisplayUnreadMessageCount;
        private UploadQuoteThread mtUploadQuote;
        private CacheQuoteThread mtCache;
        private DeleteExternalQuotesThread mtDeleteExternalQuotes;
        private FENMEROMaintenanceWatcherThread m_tMaintenanceWatcher;
        /// <summary>
        /// Message data access chosen in Initialize, exposed through MessageDataAccess and disposed
        /// in Dispose; for a manufacturer user it is the application's remote SQL object itself.
        /// </summary>
        private IMessagesDataAccess oMDA;
        /// <summary>
        /// Set only for non-manufacturer users; for a manufacturer it stays null, so
        /// CreateAllThreads never uses it and Dispose skips it.
        /// </summary>
        private ZALDETIA.LocalDataAccess.clsDataAccess oLA;
        private string m_sAppPath;
        /// <summary>
        /// Each controller wraps one work method and carries the matching work object, which the
        /// method receives back as its object argument and casts to its own type.
        /// </summary>
        private ThreadController m_oConfiguratorCacheThread;
        private LoadConfiguratorPKCache m_oConfiguratorCache;
        /// <summary>
        /// Log objects are created lazily by the Get...Log methods on their first use.
        /// </summary>
        private LogUtility m_oConfiguratorCacheLog;
        private ThreadController m_oPreloadConfiguratorDataThread;
        private PreloadConfiguratorData m_oPreLoadConfiguratorData;
        private LogUtility m_oPreLoadConfiguratorDataLog;
        private ThreadController m_oLoadTranslationsDataThread;
        private LoadTranslationsData m_oLoadTranslationsData;
        private LogUtility m_oLoadTranslationsDataLog;
        private clsApplicationObject oAppObject;

        /// <summary>
        /// Only records the application folder and its inputs; no data access or threads exist
        /// until Initialize and CreateAllThreads run.
        /// </summary>
        public ThreadManager(ZALDETIA.ApplicationObject.clsApplicationObject AppObject, AProgrammingPoints programmingPoints)
        {
            // The folder is the assembly's file path cut at the last directory separator, for
            // example a path ending in "Bin\X.dll" becomes the path ending in "Bin". If Location
            // held no separator, LastIndexOf would return -1 and Substring would throw.
            m_sAppPath = typeof(ThreadManager).Assembly.Location;
            m_sAppPath = m_sAppPath.Substring(0, m_sAppPath.LastIndexOf(System.IO.Path.DirectorySeparatorChar));

            this.oAppObject = AppObject;

            m_oProgrammingPoints = programmingPoints;
            // StartThreads and AbortAllThreads treat a null controller as not created.
            m_oConfiguratorCacheThread = null;
        }

        /// <summary>
        /// If this is skipped, the three work objects stay null; their controllers still run, but
        /// the cast in each callback yields null and the work method skips it.
        /// </summary>
        public void Initialize()
        {
            // A manufacturer works directly against remote SQL, so no local data access is built
            // and CreateAllThreads later gives ProcessMessageThread this same object as both of
            // its data access arguments.
            if (this.oAppObject.User.Manufacturer)
                this.oMDA = this.oAppObject.RemoteDataAccessSQL;
            else
            {
                // Messages go through a wrapper around the application's local data access, while
                // the next lines build a second, separate local data access object for the
                // threads.
                this.oMDA = new DataAccess(this.oAppObject.LocalDataAccess);
                // The new object is initialized on the local user database and given the user ID
                // and cache options before it is published as ThreadDataAccess, so readers of that
                // property get a configured instance.
                this.oLA = this.oAppObject.CreateLocalDataAccess();
                this.oLA.Initialize(this.oAppObject.AppConfig.LocalUserDatabase, null);
                this.oLA.UserID = this.oAppObject.User.UserID;
                this.oLA.UpdateQuoteCacheOptions(this.oAppObject.User.CacheOptions);
                this.oAppObject.ClearProcessingLockID();
                this.oAppObject.ThreadDataAccess = this.oLA;
            }
            // The work objects exist from here on, but their controllers are only built in
            // CreateAllThreads and their work only begins in StartThreads.
            m_oConfiguratorCache = new LoadConfiguratorPKCache(this.oAppObject);
            m_oPreLoadConfiguratorData = new PreloadConfiguratorData(this.oAppObject);
            m_oLoadTranslationsData = new LoadTranslationsData(this.oAppObject);
            // Replaces the upload interval default, so every upload thread built afterwards uses
            // the configured value.
            UploadQuoteThreadTime = this.oAppObject.AppConfig.UploadQuoteThreadTime;
        }

        /// <summary>
        /// Creates the PKCache log once on first use and returns the same instance afterwards.
        /// </summary>
        private LogUtility GetConfiguratorCacheLog()
        {
            if (m_oConfiguratorCacheLog == null)
            {
                m_oConfiguratorCacheLog = new LogUtility(m_sAppPath, "PKCache.log", false, 14);
            }
            return m_oConfiguratorCacheLog;
        }

        /// <summary>
        /// Creates the preload log once on first use and returns the same instance afterwards.
        /// </summary>
        private LogUtility GetPreLoadConfiguratorDataLog()
        {
            if (m_oPreLoadConfiguratorDataLog == null)
            {
                m_oPreLoadConfiguratorDataLog = new LogUtility(m_sAppPath, "Preload.log", false, 14);
            }
            return m_oPreLoadConfiguratorDataLog;
        }

        /// <summary>
        /// Nothing is started here. For example, a non-manufacturer with auto upload on, caching,
        /// deletion, preload, PKCache and the terminal watcher off, messaging visible and
        /// performance data on gets LoadTranslationsData, DownloadMessages, UploadQuotes,
        /// ProcessMessages, DisplayUnreadMessageCount and PerformanceData.
        /// </summary>
        public BraberenBackgroundThreads CreateAllThreads()
        {
            BraberenBackgroundThreads eThreadsCreated = BraberenBackgroundThreads.None;

            if (oAppObject.AppConfig.PreLoadConfiguratorData)
            {
                // Each controller is set to below-normal priority, a single-threaded apartment, a
                // name for logs and debuggers, and the caller's current culture, so its work
                // formats text the same way as the thread that called this method.
                m_oPreloadConfiguratorDataThread = new ThreadController(new ControlledThreadStart(PreLoadConfiguratorData), m_oPreLoadConfiguratorData);
                m_oPreloadConfiguratorDataThread.Exception += new ExceptionHandler(OnPreloadException);
                m_oPreloadConfiguratorDataThread.Finished += new ThreadProgress(OnPreloadFinished);
                m_oPreloadConfiguratorDataThread.ThreadPriority = ThreadPriority.BelowNormal;
                m_oPreloadConfiguratorDataThread.ApartmentState = ApartmentState.STA;
                m_oPreloadConfiguratorDataThread.ThreadName = "Preload";
                m_oPreloadConfiguratorDataThread.ThreadCulture = Thread.CurrentThread.CurrentCulture;

                eThreadsCreated |= BraberenBackgroundThreads.Preload;
            }

            //Always create this even if preload configurator data is not used.
            m_oLoadTranslationsDataThread = new ThreadController(new ControlledThreadStart(LoadTranslationsData), m_oLoadTranslationsData);
            m_oLoadTranslationsDataThread.Exception += new ExceptionHandler(OnLoadTranslationsException);
            m_oLoadTranslationsDataThread.Finished += new ThreadProgress(OnLoadTranslationsFinished);
            m_oLoadTranslationsDataThread.ThreadPriority = ThreadPriority.BelowNormal;
            m_oLoadTranslationsDataThread.ApartmentState = ApartmentState.STA;
            m_oLoadTranslationsDataThread.ThreadName = "LoadTranslations";
            m_oLoadTranslationsDataThread.ThreadCulture = Thread.CurrentThread.CurrentCulture;
            eThreadsCreated |= BraberenBackgroundThreads.LoadTranslationsData;

            // The PKCache controller is built only when the cache is enabled and catalog version
            // filtering rules are off, and unlike the other two it keeps the controller's default
            // apartment state.
            if (oAppObject.AppConfig.PKCacheEnabled && !oAppObject.DataAccess.CatalogVersionFilteringRulesEnabled)
            {
                m_oConfiguratorCacheThread = new ThreadController(new ControlledThreadStart(StartCache), m_oConfiguratorCache);
                m_oConfiguratorCacheThread.Exception += new ExceptionHandler(OnCacheException);
                m_oConfiguratorCacheThread.Finished += new ThreadProgress(OnCacheFinished);
                m_oConfiguratorCacheThread.ThreadPriority = ThreadPriority.BelowNormal;
                m_oConfiguratorCacheThread.ThreadName = "PKCache";
                m_oConfiguratorCacheThread.ThreadCulture = Thread.CurrentThread.CurrentCulture;

                eThreadsCreated |= BraberenBackgroundThreads.PKCache;
            }

            // These defaults may be raised to one minute in the manufacturer branch below.
            int nProcessMessageSleep = ProcessThreadTime;
            int nMessageCountInterval = MessageCountThreadTime;

            ZALDETIA.IDataAccess.IDataAccess oDataAccess;

            // For a manufacturer no download, upload, cache or delete threads are built; only the
            // process-message thread and the optional ones after this branch.
            if (oAppObject.User.Manufacturer)
            {// Always connected to SQL Server
                oDataAccess = oAppObject.RemoteDataAccessSQL;

                // With remoting enabled, the process interval goes from 15000 to 60000 and the
                // unread-count interval from 5000 to 60000.
                if(oAppObject.AppConfig.FENMERORemotingConfiguration.ActiveConfig.Enabled)
                {
                    nProcessMessageSleep = m_iPerformanceDataMS;
                    nMessageCountInterval = m_iPerformanceDataMS;
                }
            }
            else
            {// Local Access

                // Non-manufacturer threads work against the local data access object that
                // Initialize built and configured.
                oDataAccess = oLA;

                // The download thread is built for every non-manufacturer user, and it must exist
                // before the delete-external-quotes thread, which receives it as its last
                // argument.
                mtDownloadMessages = new ZALDETIAMessageManager.DownloadMessagesThread(DownloadThreadTime, oAppObject, m_sAppPath);

                eThreadsCreated |= BraberenBackgroundThreads.DownloadMessages;

                if (this.oAppObject.AppConfig.AutoUploadQuotes)
                {
                    this.CreateUploadQuoteThread();
                    eThreadsCreated |= BraberenBackgroundThreads.UploadQuotes;
                }

                // Caching needs both the configuration flag and enabled quote cache options; the
                // cache thread is given the application's LocalDataAccess, not oLA.
                if (oAppObject.AppConfig.AllowDataCaching && oAppObject.LocalDataAccess.QuoteCacheOptions.Enabled)
                {
                    mtCache = new ZALDETIAMessageManager.CacheQuoteThread(oAppObject, oAppObject.LocalDataAccess);
                    eThreadsCreated |= BraberenBackgroundThreads.CacheQuotes;
                }

                if (oAppObject.AppConfig.DeleteExternalQuotesOnThread)
                {
                    // The first interval is configured minutes times MINUTE, for example 15
                    // minutes gives 900000 ms; beyond 35791 minutes the product exceeds the int
                    // range.
                    mtDeleteExternalQuotes = new ZALDETIAMessageManager.DeleteExternalQuotesThread(oAppObject.AppConfig.SynchronizeExternalUserDownloadedQuotesIntervalMinutes * ThreadManager.MINUTE, m_sAppPath, true, oAppObject, m_iDeleteExternalQuotesThreadMS, mtDownloadMessages);


                    // These handlers are the same relays used by the process and upload threads,
                    // so a RecieveMessage subscriber cannot tell which thread raised it.
                    mtDeleteExternalQuotes.RecieveMessage += new ZALDETIAMessageManager.DeleteExternalQuotesThread.OnRecieveMessageHandler(this.MessageProcessed);
                    mtDeleteExternalQuotes.ContactChanged += new ZALDETIAMessageManager.DeleteExternalQuotesThread.OnContactChanged(this.ContactsChangedHandler);
                    mtDeleteExternalQuotes.DownloadQuote += new  ZALDETIAMessageManager.DeleteExternalQuotesThread.OnDownloadQuote(this.DownloadQuoteHandler);

                    eThreadsCreated |= BraberenBackgroundThreads.DeleteLocalQuotes;
                }
            }

            // Built for every user with the message data access and the general data access chosen
            // above, which are both remote SQL for a manufacturer.
            mtProcessMessages = new ZALDETIAMessageManager.ProcessMessageThread(nProcessMessageSleep, oMDA, oDataAccess, oAppObject, m_sAppPath);
            // These seven subscriptions are removed one by one in DisposeProcessMessageThread, so
            // adding an event here needs a matching removal there.
            mtProcessMessages.RetrieveDownloadProgressCallback += new RetrievesDownloadProgressCallback(RetrieveDownloadProgress);
            mtProcessMessages.SetMessageBatchMode += new ZALDETIAMessageManager.ProcessMessageThread.OnSetMessageBatchMode(BatchModeSet);
            mtProcessMessages.FinishProjectFolderUpdate += new ZALDETIAMessageManager.ProcessMessageThread.OnFinishProjectFolderUpdate(FinishProjectFolderUpdateHandler);
            mtProcessMessages.RecieveMessage += new ZALDETIAMessageManager.ProcessMessageThread.OnRecieveMessageHandler(MessageProcessed);
            mtProcessMessages.RecieveCertifiedMessage += new ZALDETIAMessageManager.ProcessMessageThread.OnRecieveCertifiedMessage(CertifyMessage);
            mtProcessMessages.RecieveOrderAckMessage += new ZALDETIAMessageManager.ProcessMessageThread.OnRecieveOrderAck(OrderMessage);
            mtProcessMessages.UpdateArchiveRestoreQuoteError += new WeltaRia.DaltaRix.Messages.UpdateArchiveRestoreError(UpdateArchiveRestoreQuoteErrorMessage);
            eThreadsCreated |= BraberenBackgroundThreads.ProcessMessages;

            // ValidateSecurity("HideMessaging") returning true hides messaging, so the
            // unread-count thread is built only when it returns false.
            if (!oAppObject.User.ValidateSecurity("HideMessaging"))
            {
                mtDisplayUnreadMessageCount = new ZALDETIAMessageManager.DisplayUnreadMessageCountThread(nMessageCountInterval, oMDA, oAppObject, m_sAppPath, Thread.CurrentThread.CurrentCulture);
                mtDisplayUnreadMessageCount.MessageCount += new ZALDETIAMessageManager.DisplayUnreadMessageCountThread.OnMessageCount(OnMessageCnt);
                eThreadsCreated |= BraberenBackgroundThreads.DisplayUnreadMessageCount;
            }

            // Because of short-circuit evaluation, IsTerminalSession is queried only when both
            // configuration flags are set.
            if (this.oAppObject.AppConfig.UseSharedAppFolderForTerminalServices && this.oAppObject.AppConfig.ForceTerminalServicesShutdown
                && TerminalServer.IsTerminalSession())
            { //If in terminal services session kick them out if there was a maintenance release
                m_tMaintenanceWatcher = new FENMEROMaintenanceWatcherThread(this.oAppObject.AppConfig);
                eThreadsCreated |= BraberenBackgroundThreads.TerminalServicesMaintenanceWatcher;
            }

            // only create this if it's enabled in the settings
            if (!oAppObject.User.ValidateSecurity("TurnOffPerformanceData"))
            {
                m_oPerformanceData = new PerformanceDataThread(m_iPerformanceDataMS, m_sAppPath, this.oAppObject);
                eThreadsCreated |= BraberenBackgroundThreads.PerformanceData;
            }
            return eThreadsCreated;
        }

        /// <summary>
        /// A thread is started only if it was built and its flag is in the argument, so flags for
        /// threads never built are ignored. For example, Preload | ProcessMessages with no preload
        /// controller starts only the process-message thread. Translations start last.
        /// </summary>
        public void StartThreads(BraberenBackgroundThreads eThreadsToStart)
        {
            // The three controller-based threads also check Started, so a repeated call does not
            // start them again; the worker threads have no such check here and rely on their own
            // Start.
            if( m_oPreloadConfiguratorDataThread != null &&
                !m_oPreloadConfiguratorDataThread.Started &&
                ((eThreadsToStart & BraberenBackgroundThreads.Preload) != BraberenBackgroundThreads.None))
                m_oPreloadConfiguratorDataThread.Start();

            if (m_oConfiguratorCacheThread != null &&
                !m_oConfiguratorCacheThread.Started &&
                ((eThreadsToStart & BraberenBackgroundThreads.PKCache) != BraberenBackgroundThreads.None))
                m_oConfiguratorCacheThread.Start();

            if (mtDownloadMessages != null &&
                ((eThreadsToStart & BraberenBackgroundThreads.DownloadMessages) != BraberenBackgroundThreads.None))
                mtDownloadMessages.Start();

            if (mtUploadQuote != null &&
                ((eThreadsToStart & BraberenBackgroundThreads.UploadQuotes) != BraberenBackgroundThreads.None))
                mtUploadQuote.Start();

            if (mtCache != null &&
                ((eThreadsToStart & BraberenBackgroundThreads.CacheQuotes) != BraberenBackgroundThreads.None))
                mtCache.Start();

            if (mtDeleteExternalQuotes != null &&
                ((eThreadsToStart & BraberenBackgroundThreads.DeleteLocalQuotes) != BraberenBackgroundThreads.None))
                mtDeleteExternalQuotes.Start();

            if (mtProcessMessages != null &&
                ((eThreadsToStart & BraberenBackgroundThreads.ProcessMessages) != BraberenBackgroundThreads.None))
                mtProcessMessages.Start();

            if (mtDisplayUnreadMessageCount != null &&
                ((eThreadsToStart & BraberenBackgroundThreads.DisplayUnreadMessageCount) != BraberenBackgroundThreads.None))
                mtDisplayUnreadMessageCount.Start();

            if (m_tMaintenanceWatcher != null &&
                ((eThreadsToStart & BraberenBackgroundThreads.TerminalServicesMaintenanceWatcher) != BraberenBackgroundThreads.None))
                m_tMaintenanceWatcher.Start();

            if (m_oPerformanceData != null &&
                ((eThreadsToStart & BraberenBackgroundThreads.PerformanceData) != BraberenBackgroundThreads.None))
                m_oPerformanceData.Start();

            if (m_oLoadTranslationsDataThread != null &&
                !m_oLoadTranslationsDataThread.Started &&
                ((eThreadsToStart & BraberenBackgroundThreads.LoadTranslationsData) != BraberenBackgroundThreads.None))
                m_oLoadTranslationsDataThread.Start();
        }

        /// <summary>
        /// Each Abort method checks its field for null itself, so threads that were never created
        /// are skipped.
        /// </summary>
        public void AbortAllThreads()
        {
            this.AbortDownloadMessagesThread();
            this.AbortProcessMessageThread();
            this.AbortUploadQuoteThread();
            this.AbortDisplayUnreadMessageCountThread();
            this.AbortCacheQuoteThread();
            this.AbortPerformanceDataThread();
            this.AbortDeleteExternalQuotesThread();

            if (m_tMaintenanceWatcher != null)
            {
                AbortFENMEROMaintenanceWatcherThread();
            }

            if (m_oConfiguratorCacheThread != null)
            {
                // Removing handlers with new delegate instances works because delegate removal
                // matches on target object and method, not on instance identity.
                m_oConfiguratorCacheThread.Abort();
                m_oConfiguratorCacheThread.Exception -= new ExceptionHandler(OnCacheException);
                m_oConfiguratorCacheThread.Finished -= new ThreadProgress(OnCacheFinished);
            }
        }

        /// <summary>
        /// For non-manufacturer users this creates and starts an upload thread outside of
        /// CreateAllThreads. If one already exists, it is stopped and replaced with a new
        /// thread.
        /// </summary>
        public void CreateAndStartUploadQuoteThread()
        {
            // Does nothing for manufacturer users or when auto upload is off. Otherwise the old
            // thread is stopped first, which detaches its RecieveMessage handler before the field
            // is overwritten.
            if (!oAppObject.User.Manufacturer && this.oAppObject.AppConfig.AutoUploadQuotes)
            {
                this.StopUploadQuoteThread();
                this.CreateUploadQuoteThread();
                mtUploadQuote.Start();
            }
        }

        /// <summary>
        /// Always builds a new upload thread with the interval set by Initialize and hooks its
        /// messages to the shared relay; it does not start the thread.
        /// </summary>
        private void CreateUploadQuoteThread()
        {
            mtUploadQuote = new ZALDETIAMessageManager.UploadQuoteThread(UploadQuoteThreadTime, oAppObject, m_sAppPath, m_oProgrammingPoints);
            if (this.ContactSyncObject != null)
            {
                mtUploadQuote.ContactSyncObject = this.ContactSyncObject;
            }
            mtUploadQuote.RecieveMessage += new ZALDETIAMessageManager.UploadQuoteThread.OnRecieveMessageHandler(MessageProcessed);
        }

        /// <summary>
        /// The thread is stopped, then disposed, then the field is nulled, so StartThreads and the
        /// Abort methods treat it as absent afterwards.
        /// </summary>
        public void StopDownloadMessagesThread()
        {
            if (mtDownloadMessages != null)
            {
                mtDownloadMessages.Stop();
                mtDownloadMessages.Dispose();
                mtDownloadMessages = null;
            }
        }

        public void StopProcessMessageThread()
        {
            if (mtProcessMessages != null)
            {
                mtProcessMessages.Stop();
                DisposeProcessMessageThread();
            }
        }

        /// <summary>
        /// Shared by the Stop and Abort paths so the unsubscriptions live in one place; it
        /// dereferences the field without a check, so callers must check for null first.
        /// </summary>
        private void DisposeProcessMessageThread()
        {//Unsubscribe from all of the thread's events and then dispose of the thread.
            mtProcessMessages.RetrieveDownloadProgressCallback -= new RetrievesDownloadProgressCallback(RetrieveDownloadProgress);
            mtProcessMessages.SetMessageBatchMode -= new ProcessMessageThread.OnSetMessageBatchMode(BatchModeSet);
            mtProcessMessages.FinishProjectFolderUpdate -= new ProcessMessageThread.OnFinishProjectFolderUpdate(FinishProjectFolderUpdateHandler);
            mtProcessMessages.RecieveMessage -= new ProcessMessageThread.OnRecieveMessageHandler(MessageProcessed);
            mtProcessMessages.RecieveCertifiedMessage -= new ProcessMessageThread.OnRecieveCertifiedMessage(CertifyMessage);
            mtProcessMessages.RecieveOrderAckMessage -= new ProcessMessageThread.OnRecieveOrderAck(OrderMessage);
            mtProcessMessages.UpdateArchiveRestoreQuoteError -= new WeltaRia.DaltaRix.Messages.UpdateArchiveRestoreError(UpdateArchiveRestoreQuoteErrorMessage);
            mtProcessMessages.Dispose();
            mtProcessMessages = null;
        }

        /// <summary>
        /// Same contract as DisposeProcessMessageThread: the caller must have checked for null, and
        /// the field is nulled afterwards.
        /// </summary>
        private void DisposeDisplayUnreadMessageCountThread()
        {//Unsubscribe to all of this thread's events and then dispose the thread.
            mtDisplayUnreadMessageCount.MessageCount -= new DisplayUnreadMessageCountThread.OnMessageCount(OnMessageCnt);
            mtDisplayUnreadMessageCount.Dispose();
            mtDisplayUnreadMessageCount = null;
        }

        public void StopDisplayUnreadMessageCountThread()
        {
            if (mtDisplayUnreadMessageCount != null)
            {
                mtDisplayUnreadMessageCount.Stop();
                DisposeDisplayUnreadMessageCountThread();
            }
        }

        /// <summary>
        /// The handler is detached before Stop, so messages the thread reports while stopping are
        /// not relayed; the process-message path instead detaches after Stop.
        /// </summary>
        public void StopUploadQuoteThread()
        {
            if (mtUploadQuote != null)
            {
                mtUploadQuote.RecieveMessage -= new UploadQuoteThread.OnRecieveMessageHandler(MessageProcessed);

                mtUploadQuote.Stop();
                mtUploadQuote.Dispose();
                mtUploadQuote = null;
            }
        }

        public void StopCacheQuoteThread()
        {
            if (mtCache != null)
            {
                mtCache.Stop();
                mtCache.Dispose();
                mtCache = null;
            }
        }

        public void StopFENMEROMaintenanceWatcherThread()
        {
            if (m_tMaintenanceWatcher != null)
            {
                m_tMaintenanceWatcher.Stop();
                m_tMaintenanceWatcher.Dispose();
                m_tMaintenanceWatcher = null;
            }
        }

        /// <summary>
        /// Also requires the DeleteExternalQuotesOnThread flag; since CreateAllThreads builds the
        /// thread only when that flag is set, both checks agree unless the configuration changes in
        /// between.
        /// </summary>
        public void StopDeleteExternalQuotesThread()
        {
            if (oAppObject.AppConfig.DeleteExternalQuotesOnThread && mtDeleteExternalQuotes != null)
            {
                mtDeleteExternalQuotes.RecieveMessage -= new ZALDETIAMessageManager.DeleteExternalQuotesThread.OnRecieveMessageHandler(this.MessageProcessed);
                mtDeleteExternalQuotes.ContactChanged -= new ZALDETIAMessageManager.DeleteExternalQuotesThread.OnContactChanged(this.ContactsChangedHandler);
                mtDeleteExternalQuotes.DownloadQuote -= new ZALDETIAMessageManager.DeleteExternalQuotesThread.OnDownloadQuote(this.DownloadQuoteHandler);
                mtDeleteExternalQuotes.Stop();
                mtDeleteExternalQuotes.Dispose();
                mtDeleteExternalQuotes = null;
            }
        }

        /// <summary>
        /// The Abort methods mirror the Stop methods but call Abort on the thread instead of Stop.
        /// </summary>
        public void AbortDownloadMessagesThread()
        {
            if (mtDownloadMessages != null)
            {
                mtDownloadMessages.Abort();
                mtDownloadMessages.Dispose();
                mtDownloadMessages = null;
            }
        }

        public void AbortProcessMessageThread()
        {
            if (mtProcessMessages != null)
            {
                mtProcessMessages.Abort();
                DisposeProcessMessageThread();
            }
        }

        public void AbortDisplayUnreadMessageCountThread()
        {
            if (mtDisplayUnreadMessageCount != null)
            {
                mtDisplayUnreadMessageCount.Abort();
                DisposeDisplayUnreadMessageCountThread();
            }
        }

        public void AbortUploadQuoteThread()
        {
            if (mtUploadQuote != null)
            {
                mtUploadQuote.RecieveMessage -= new UploadQuoteThread.OnRecieveMessageHandler(MessageProcessed);

                mtUploadQuote.Abort();
                mtUploadQuote.Dispose();
                mtUploadQuote = null;
            }
        }

        public void AbortCacheQuoteThread()
        {
            if (mtCache != null)
            {
                mtCache.Abort();
                mtCache.Dispose();
                mtCache = null;
            }
        }

        public void AbortFENMEROMaintenanceWatcherThread()
        {
            if (m_tMaintenanceWatcher != null)
            {
                m_tMaintenanceWatcher.Abort();
                m_tMaintenanceWatcher.Dispose();
                m_tMaintenanceWatcher = null;
            }
        }

        /// <summary>
        /// The security check repeats the creation condition from CreateAllThreads; the null check
        /// alone already covers a thread that was never created.
        /// </summary>
        public void AbortPerformanceDataThread()
        {
            // if the perf data is turned off, then the thread will not get
            // created so the next check would just prevent you from trying
            // to stop a non existent thread.
            if (!oAppObject.User.ValidateSecurity("TurnOffPerformanceData"))
            {
                if (m_oPerformanceData != null)
                {
                    m_oPerformanceData.Abort();
                    m_oPerformanceData.Dispose();
                    m_oPerformanceData = null;
                }
            }
        }

        /// <summary>
        /// Unlike StopDeleteExternalQuotesThread, this checks only for null and ignores the
        /// configuration flag.
        /// </summary>
        public void AbortDeleteExternalQuotesThread()
        {
            if (mtDeleteExternalQuotes != null)
            {
                mtDeleteExternalQuotes.RecieveMessage -= new ZALDETIAMessageManager.DeleteExternalQuotesThread.OnRecieveMessageHandler(this.MessageProcessed);
                mtDeleteExternalQuotes.ContactChanged -= new ZALDETIAMessageManager.DeleteExternalQuotesThread.OnContactChanged(this.ContactsChangedHandler);
                mtDeleteExternalQuotes.DownloadQuote -= new ZALDETIAMessageManager.DeleteExternalQuotesThread.OnDownloadQuote(this.DownloadQuoteHandler);
                mtDeleteExternalQuotes.Abort();
                mtDeleteExternalQuotes.Dispose();
                mtDeleteExternalQuotes = null;
            }
        }

        /// <summary>
        /// Passes the call to the four threads that keep quote lists; each is skipped when not
        /// created.
        /// </summary>
        public void ClearQuoteLists()
        {
            if (mtProcessMessages != null)
                mtProcessMessages.ClearQuoteList();

            if (mtUploadQuote != null)
                mtUploadQuote.ClearQuoteList();

            if (mtCache != null)
                mtCache.ClearQuoteList();

            if (mtDeleteExternalQuotes != null)
                mtDeleteExternalQuotes.ClearQuoteList();
        }

        /// <summary>
        /// Write-only: the same quote is pushed to each existing thread at the time of the set, so
        /// a thread created later, for example by CreateAndStartUploadQuoteThread, does not get it
        /// until this is set again.
        /// </summary>
        public clsQuotation CurrentOpenQuote
        {
            set
            {
                if (mtProcessMessages != null)
                    mtProcessMessages.CurrentOpenQuote = value;

                if (mtUploadQuote != null)
                    mtUploadQuote.CurrentOpenQuote = value;

                if (mtCache != null)
                    mtCache.CurrentOpenQuote = value;

                if (mtDeleteExternalQuotes != null)
                    mtDeleteExternalQuotes.CurrentOpenQuote = value;
            }
        }

        /// <summary>
        /// Null until Initialize has run.
        /// </summary>
        public IMessagesDataAccess MessageDataAccess
        {
            get { return this.oMDA; }
        }

        /// <summary>
        /// Threads are aborted before the data access objects they were given are disposed. For a
        /// manufacturer, oMDA is the application's RemoteDataAccessSQL, so that object is disposed
        /// here too.
        /// </summary>
        public void Dispose()
        {
            this.AbortAllThreads();

            if (oMDA != null)
                oMDA.Dispose();

            if (oLA != null)
                oLA.Dispose();
        }

        /// <summary>
        /// This and the following relays do nothing when the public event has no subscribers.
        /// </summary>
        private void OnMessageCnt(int count)
        {
            if (MessageCount != null)
                MessageCount(count);
        }

        private void BatchModeSet(bool BatchModeOn)
        {
            if (SetMessageBatchMode != null)
                SetMessageBatchMode(BatchModeOn);
        }

        /// <summary>
        /// When no one subscribes, the process-message thread gets null instead of a progress
        /// callback.
        /// </summary>
        private TormeVex.IASIProgressCallback4 RetrieveDownloadProgress(Guid quoteID)
        {
            if (RetrieveDownloadProgressCallback != null)
                return RetrieveDownloadProgressCallback(quoteID);
            return null;
        }

        void UpdateArchiveRestoreQuoteErrorMessage(Guid quoteID, string errorMessage)
        {
            if (UpdateArchiveRestoreError != null)
                UpdateArchiveRestoreError(quoteID, errorMessage);
        }

        private void FinishProjectFolderUpdateHandler(int FolderUpdateCode)
        {
            if (FinishProjectFolderUpdate != null)
                FinishProjectFolderUpdate(FolderUpdateCode);
        }

        private void MessageProcessed(bool RefreshLineItemControl, Guid QuoteID)
        {
            if (RecieveMessage != null)
            {
                RecieveMessage(RefreshLineItemControl, QuoteID);
            }
        }

        private void CertifyMessage(Guid QuoteID)
        {
            if (RecieveCertifiedMessage != null)
            {
                RecieveCertifiedMessage(QuoteID);
            }
        }

        private void ContactsChangedHandler(object sender, EventArgs e)
        {
            if (ContactsChanged != null)
                ContactsChanged(sender, e);
        }

        private void DownloadQuoteHandler(Guid gQuoteID, bool SuppressMessage, bool LoadAllLines, bool UseQuoteCache, bool suppressErrorMessage)
        {
            if (DownloadQuote != null)
                DownloadQuote(gQuoteID, SuppressMessage, LoadAllLines, UseQuoteCache, suppressErrorMessage);
        }

        private void OrderMessage(Guid QuoteID)
        {
            if (RecieveOrderAckMessage != null)
            {
                RecieveOrderAckMessage(QuoteID);
            }
        }

        /// <summary>
        /// Returns at once if the controller is already stopping before work begins; once Preload
        /// starts, this code does not check Stopping again.
        /// </summary>
        void PreLoadConfiguratorData(ThreadController c, object o)
        {
            // check to see if we have been asked to stop running
            if (c.Stopping)
                return;
            GetPreLoadConfiguratorDataLog().PostMessage("Start pre loading");
            // A null work object passes the cast and is then skipped by the overload below.
            PreLoadConfiguratorData((PreloadConfiguratorData)o);
        }

        void PreLoadConfiguratorData(PreloadConfiguratorData preLoad)
        {
            if (preLoad != null)
            {
                preLoad.Preload();
            }
        }

        /// <summary>
        /// Same pattern as the preload callback: check Stopping once, log the start, then hand the
        /// cast work object to the overload.
        /// </summary>
        void StartCache(ThreadController c, object o)
        {
            // check to see if we have been asked to stop running
            if (c.Stopping)
                return;
            GetConfiguratorCacheLog().PostMessage("Start loading cache");
            StartCache((LoadConfiguratorPKCache)o);
        }

        void StartCache(LoadConfiguratorPKCache cache)
        {
            if (cache != null)
            {
                cache.LoadCache();
            }
        }

        /// <summary>
        /// Controller exceptions are written with their message, source and stack trace to the log
        /// for that task.
        /// </summary>
        private void OnPreloadException(object sender, Exception e)
        {
            GetPreLoadConfiguratorDataLog().PostMessage(e.Message, e.Source, e.StackTrace);
        }

        private void OnPreloadFinished(object sender)
        {
            GetPreLoadConfiguratorDataLog().PostMessage("Pre load finished");
        }

        private void OnCacheException(object sender, Exception e)
        {
            GetConfiguratorCacheLog().PostMessage(e.Message, e.Source, e.StackTrace);
        }

        /// <summary>
        /// Logged when the PKCache controller raises Finished.
        /// </summary>
        private void OnCacheFinished(object sender)
        {
            GetConfiguratorCacheLog().PostMessage("End loading cache");
        }

        /// <summary>
        /// Does nothing when no upload thread exists, for example for manufacturer users or when
        /// auto upload is off.
        /// </summary>
        public void ForceRunUploadQuoteThreadOnClosing()
        {
            if (this.mtUploadQuote != null)
            { // this is attempt to catch the case where auto upload switches are set, but there's not a upload thread bc, there's no network connection
                this.mtUploadQuote.ForceRunOnClosing();
            }
        }

        /// <summary>
        /// Same guards as AbortPerformanceDataThread: the security check and then the null check.
        /// </summary>
        public void ForceRunPerformanceDataThread()
        {
            // if the perf data is turned off, then the thread will not get
            // created so the next check would just prevent you from trying
            // to stop a non existent thread.
            if (!oAppObject.User.ValidateSecurity("TurnOffPerformanceData"))
            {
                if (m_oPerformanceData != null)
                {
                    m_oPerformanceData.ForceRun();
                }
            }
        }

        /// <summary>
        /// Starts loading all of the translations into new localdataaccess object.
        /// </summary>
        void LoadTranslationsData(ThreadController c, object o)
        {
            // check to see if we have been asked to stop running
            if (c.Stopping)
                return;
            GetLoadTranslationsDataLog().PostMessage("Start translations loading");
            LoadTranslationsData((LoadTranslationsData)o);
        }

        void LoadTranslationsData(LoadTranslationsData loadTranslations)
        {
            if ((loadTranslations != null))
            {
                loadTranslations.LoadTranslations();
            }
        }

        /// <summary>
        /// Records a translations controller exception in the same log as the start and finish
        /// messages.
        /// </summary>
        private void OnLoadTranslationsException(object sender, Exception e)
        {
            GetLoadTranslationsDataLog().PostMessage(e.Message, e.Source, e.StackTrace);
        }

        private void OnLoadTranslationsFinished(object sender)
        {
            GetLoadTranslationsDataLog().PostMessage("Translations loading finished");
        }

        /// <summary>
        /// Creates the translations log once on first use and returns the same instance afterwards.
        /// </summary>
        private LogUtility GetLoadTranslationsDataLog()
        {
            if (m_oLoadTranslationsDataLog == null)
            {
                m_oLoadTranslationsDataLog = new LogUtility(m_sAppPath, "LoadTranslations.log", false, 14);
            }
            return m_oLoadTranslationsDataLog;
        }
    }
}
