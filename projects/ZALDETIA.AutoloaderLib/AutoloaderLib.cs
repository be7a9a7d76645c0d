/*
 * Holds the settings and shared state of the autoloader library in one partial class: Win32
 * interop declarations for OS, remote-session and symbolic-link queries, file-name and limit
 * constants, and many fields exposed through properties. Every constructor chains into one main
 * constructor. It fills defaults and creates the logger. Only when a session ID and update server
 * are given does it initialize the data access module and split the authentication ticket into
 * user name and password, before calling UpdateDataProviderType. The remaining methods decide
 * brand access from the brand fields, check a heartbeat file in the root directory to decide
 * whether to skip work while a background download is running, and ask the data access module
 * whether the session is logged in remotely, creating that module on first use.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using Ionic;
using System.Security.Cryptography;
using System.DirectoryServices;
using System.Runtime.InteropServices;
using ZALDETIA.Autoloader;
using System.Net;
using System.Text.RegularExpressions;
using System.Management;

namespace ZALDETIA.AutoloaderLib
{
    public partial class AutoloaderLib
    {
        #region OS detection
        /// <summary>
        /// Field order and types mirror the native OSVERSIONINFOEX layout with sequential packing;
        /// reordering, adding or retyping a field shifts the offsets GetVersionEx writes to.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct OSVERSIONINFOEX
        {
            /// <summary>
            /// Under the Win32 contract the caller sets this to Marshal.SizeOf of the struct before
            /// calling GetVersionEx, which uses it to tell this extended layout from the shorter
            /// one.
            /// </summary>
            public int dwOSVersionInfoSize;
            public int dwMajorVersion;
            public int dwMinorVersion;
            public int dwBuildNumber;
            public int dwPlatformId;

            /// <summary>
            /// Stored inline as a fixed 128-character buffer; the imports declare no CharSet, so
            /// the default ANSI marshalling applies.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
            public string szCSDVersion;
            public ushort wServicePackMajor;
            public ushort wServicePackMinor;
            /// <summary>
            /// Bit mask tested against the VER_SUITE_* constants below.
            /// </summary>
            public ushort wSuiteMask;
            /// <summary>
            /// Compared against VER_NT_WORKSTATION, VER_NT_DOMAIN_CONTROLLER and VER_NT_SERVER.
            /// </summary>
            public byte wProductType;
            public byte wReserved;
        }

        /// <summary>
        /// Returns false when the call fails; read the struct contents only after a true result.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Bool)]
        [DllImport("kernel32.dll")]
        public static extern bool GetVersionEx(ref OSVERSIONINFOEX osVersionInfo);
        /// <summary>
        /// With SM_REMOTESESSION as the index it returns nonzero when the process runs in a remote
        /// desktop session.
        /// </summary>
        [DllImport("user32.dll")]
        public static extern int GetSystemMetrics(int nIndex);

        /// <summary>
        /// Returns a raw handle; each handle opened here needs a matching CloseHandle, and because
        /// SetLastError is on, the failure code can be read with Marshal.GetLastWin32Error.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern IntPtr CreateFile(string lpFileName, int dwDesiredAccess, int dwShareMode, IntPtr lpSecurityAttributes, int dwCreationDisposition, int dwFlagsAndAttributes, IntPtr hTemplateFile);
        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern int CloseHandle(IntPtr hObject);
        /// <summary>
        /// Returns nonzero on success; lpBytesReturned reports how much of the output buffer was
        /// filled.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern int DeviceIoControl(IntPtr hDevice, int dwIoControlCode, IntPtr lpInBuffer, int nInBufferSize, IntPtr lpOutBuffer, int nOutBufferSize, out int lpBytesReturned, IntPtr lpOverlapped);
        /// <summary>
        /// The return value is a 1-byte BOOLEAN, so it is marshalled as a single byte.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true)]
        [return: MarshalAs(UnmanagedType.I1)]
        public static extern bool CreateSymbolicLink(string lpSymlinkFileName, string lpTargetFileName, int dwFlags);
        
        // This comes from winmetrics.h, and not included in the .NET Framework interop.
        public const int SM_REMOTESESSION = 0x1000;

        /// <summary>
        /// -1 stands for the local server or the current session when passed to the FENMERO calls.
        /// </summary>
        public const int FENMERO_CURRENT_SERVER_HANDLE = -1;
        /// <summary>
        /// The values 0, 1 and 2 are distinct protocol codes; compare a session's protocol type
        /// against them for equality.
        /// </summary>
        public const int FENMERO_PROTOCOL_TYPE_CONSOLE = 0;
        public const int FENMERO_PROTOCOL_TYPE_ICA = 1;
        public const int FENMERO_PROTOCOL_TYPE_RDP = 2;
        public const int FENMERO_CURRENT_SESSION = -1;

        public const int BRABEREN_DB_SET_3027 = 7;

        public const int VER_NT_WORKSTATION = 1;
        public const int VER_NT_DOMAIN_CONTROLLER = 2;
        public const int VER_NT_SERVER = 3;

        /// <summary>
        /// Each suite value is a single bit, so several can be set in wSuiteMask at once; test with
        /// (mask &amp; VER_SUITE_TERMINAL) != 0 rather than equality.
        /// </summary>
        public const int VER_SUITE_SMALLBUSINESS = 1;
        public const int VER_SUITE_ENTERPRISE = 2;
        public const int VER_SUITE_TERMINAL = 16;
        public const int VER_SUITE_DATACENTER = 128;
        public const int VER_SUITE_SINGLEUSERTS = 256;
        public const int VER_SUITE_PERSONAL = 512;
        public const int VER_SUITE_BLADE = 1024;

        #endregion

        #region WCF Constants
        
        // timeout for WCF services. 
        public const int TIMEOUT_LENGTH = 90000;   

        // buffer size for downloads for WCF services.
        public const int CHUNK_SIZE = 92160;

        // Max buffer size
        public const int MAX_CHUNK_SIZE = 33500000;

        // The number of chunks to be sent during download.
        public const int CHUNK_COUNT = 60;
        #endregion
        
        private const string XCEED_LICENSE = "<XCEED_LICENSE_KEY>";

        public const string CONFIGURATOR_ID = "201891C3-47B7-4B32-926F-68FA57E4834F";

        /// <summary>
        /// Path constants start with a backslash, so appending one to a directory without a
        /// trailing separator gives a full path: a root of "C:\App" plus AutoloaderConfig gives
        /// "C:\App\autoloader.config", while a root ending in a backslash would give a doubled
        /// separator.
        /// </summary>
        public const string DOTNET_TEMP_FOLDER = @"\ZALDETIA_dotnet_temp";

        public const string DB_INTEGRATION_PATH = @"\DBIntegration";
        public const string BRABEREN_DB_ACCESS = @"\Braberen.mdb";
        public const string BRABEREN_DB_SQLCE = @"\Braberen.sdf";
        public const string BRABEREN_DB_PASSWORD_FILE = @"\Braberen.dat";
        public const string BRABEREN_DB_TEMP_SQLCE = @"\Braberen-temp.sdf";
        public const string BRABEREN_DB_PASSWORD_FILE_TEMP = @"\Braberen-temp.dat";
        public const string BRABEREN_DB_ACCESS_BACKUP = @"\Braberen.mdb.bak.zip";
        public const string BRABEREN_DB_SQLCE_BLANK = @"\BlankBraberen.sdf";
        #region Private constants
        private const string BRABEREN_DB_ACCESS_BACKUP_PASSWORD = @"<BACKUP_ARCHIVE_PASSWORD>";
        private const string BRABEREN_PASSWORD_KEY = "<PASSWORD_KEY>";
        private const string BLANKBRABEREN_DB_PASSWORD = "<BLANK_DB_PASSWORD>";
        private const string REPORTING_DB = @"\Reporting.mdb";
        private const string REPORTING_SQLITE_DB = @"\Reporting.db3";
        private const string BRABEREN_BASE_PATH = @"\Braberen";
        #endregion
        private const string BRABEREN_APP = @"BRABEREN";

        public const string AutoloaderConfig = @"\autoloader.config";
        public const string AutoloaderIPConfig = @"\autoloaderIP.config";
        public const string AutoloaderEncryptedConfig = @"\autoloader.config.enc";
        public const string TerminalServerPathsConfig = @"\TerminalServerPaths.xml";
        public const string BASE_CAMP_DOWNLOAD_REQUESTED_FILENAME = @"\DownloadRequested";
        
        /// <summary>
        /// -1 marks no brand. HasAccessToBrand grants brand 0 to everyone but treats -1 like any
        /// other ID, so -1 passes only when the user has all brands or lists -1.
        /// </summary>
        public const int INVALID_BRAND_ID = -1;

        /// <summary>
        /// The display text and MIN_DISK_SPACE describe the same threshold, so a change to one
        /// needs the same change to the other.
        /// </summary>
        private const string MIN_DISK_SPACE_STR = "100 MB";
        private const float MIN_DISK_SPACE = 0.1f;  // 100 MB = .1 GB
        private const float KILO_BITS = (float)(1024);

        public const string CentralizedFilterRuleFileName = "centralizedproductfilterrule_brand";
        public const string CentralizedFilterRuleXMLFileName = "rulespublish.xml";

        /// <summary>
        /// Both attribute-name constants hold the same text, so a comparison against either one
        /// matches the same attribute.
        /// </summary>
        public const string SQL_TO_ACCESS_SUBTABLEDATA_ATTRIBUTE = "subtabledata";
        public const string DATABASE_UPDATES_SUBTABLEDATA_ATTRIBUTE = "subtabledata";
        public const string SQL_TO_ACCESS_TABLE_LEVEL_DATA_SEPARATOR = "-.-";

        /// <summary>
        /// Returns the private field as it is; it stays empty unless other members of the class
        /// assign it.
        /// </summary>
        public string LocalReportingDatabasePassword { get { return m_sReportingDBPwd; } }

        private string m_sReportingDBPwd = string.Empty;

        /// <summary>
        /// Created lazily by InitDataAccessModule, either in the constructor when a session is
        /// supplied or on the first LoggedInRemotely call; the DataAccessModule property can also
        /// replace it.
        /// </summary>
        private ZALDETIA.Autoloader.DataAccessManager m_oDataAccessModule;

        private bool m_bIsBackupCreateEnabled;
        private string UserID;
        private string SessionID;
        private string sUsername;
        private string sPassword;
        private string UpdateServer;
        private string AuthenticateServer;
        private string RootDirectory;
        private Guid ConfiguratorID;

        private List<string> AutoloaderFiles;
        private string[] arAutoloaderFiles;
        private string[] arAutoloaderFileVersions;

        private string RemoteServer1;
        private string SecureService;
        private string AutoloaderService;
        public bool SkipImages;
        private bool SkipAutoloader;
        private bool SkipAutoloaderAllowRunAutoloader;
        private bool SkipSkipAutoloaderDialog;

        private bool SetConnString;
        private bool m_bInternalUser;

        private bool m_bAllowConversionOfBraberenDatabase;

        private string m_sGlobalCacheLocation;
        private string m_sGlobalCacheUser;
        private string m_sGlobalCachePassword;
        private string m_sGlobalCacheDomain;
        private bool m_bGlobalCacheEnabled;
        private bool m_bWCFHttpsViaProxy;
        private int m_iWCFTimeOutMinutes;
        private int m_iWCFMaxMessageSize = 1000000;

        private DataProviderType m_eDataProviderType;

        private bool m_UseProfileFolderForTempDir;
        private string m_sTerminalServerDatabaseDirectory;
        
        private bool m_bProcessPKDeletes;

        private int m_iMinutesFromWarningToShutdownForTS;
        private bool m_bForceTerminalServicesShutdown;

        private string m_sPortsFileDirectory;

        private string m_sEmailServer;
        private string m_sEmailFrom;
        private string m_sEmailTo;
        private bool bErrorEmailSent = false;

        private string m_sPKUpdateFailedError;

        private bool m_WriteManifestDebugXmlFiles;
        System.Collections.ArrayList m_alWebHostingServers;

        private bool m_SkipPKupdateForMP = false;

        private int m_iExternalUsersDatabaseUpdateTimeFrame;
        private int m_iInternalUsersDatabaseUpdateTimeFrame;
        private List<string> m_lstCustomDatabaseNames;
        private bool m_bUpdateCustomDB = false;

        private string m_sWebAuthenticationKey;

        private bool m_bSkipAutoloaderAfterUpdate;

        private List<string> m_lstExcludedLocalManifestDirectories;
        private List<string> m_lstExcludedLocalManifestFiles;
        
        private bool m_bUseMachineIDForCustomDBUpdates;
        private string m_sMachineID;

        private AutoloaderSectionsThatCanFail m_AutoloaderFailedUpdatesThatPreventLogin;
        private AutoloaderSectionsThatCanFail m_AutoloaderFailedUpdatesThatDisplayWarning;

        private bool m_bCompactAndRepairBrabeRenDBBeforeUpdate;
        private CRC oCRC;
        private LogUtility oLogUtil;

        private bool m_bDataCacheEnabled;
        private string m_sDataCacheDirectory;

        /// <summary>
        /// Matches names that end in "pk" followed by one or more digits, ignoring case:
        /// "BrandPK12" and "pk7" match, while "pk12a" and "pk" do not.
        /// </summary>
        private Regex m_oPKRegex = new Regex(@"pk\d+$", RegexOptions.IgnoreCase);

        private MD5 m_oMD5 = new MD5CryptoServiceProvider();

        private bool m_bUserHasAccessToAllBrands;
        private int[] m_iUserBrands;

        private bool m_bSkipManifestCacheCheck;
        private bool m_bDisableBaseCampLink = false;
        private int m_iUpgradeButtonTimer;
        /// <summary>
        /// Starts at 15, while UpgradeButtonTimerSeconds starts at 5 in the constructor.
        /// </summary>
        private int m_iDownloadNowButtonTimerSeconds = 15;

        private List<string> m_alLocalizations;

        private UserSettings UserSettings;

        private Dictionary<int, int> centralizedFilteringRuleVerions;
        private bool versionsLoaded = false;

        private bool m_bBypassBaseCamp;

        private bool m_bProcessPerformanceData;
        /// <summary>
        /// Default endpoint; only the read-only PerformanceDataURL property exposes it.
        /// </summary>
        private string m_sPerformanceDataURL = "http://basecamp.example/BaseCampWebServices/BaseCampServices.asmx";
        private string m_sAutoloaderThrottlingProfile = string.Empty;

        /// <summary>
        /// Starts as None and only the read-only CacheRole property exposes it, so it changes only
        /// from inside the class.
        /// </summary>
        private CacheRoles m_oCacheRole = CacheRoles.None;

        /// <summary>
        /// Starts as null, a third state separate from true and false.
        /// </summary>
        private bool? m_bIsUserInternal = null;

        private bool m_bEnablePKManagementOnTerminalServers = false;
        private int m_iDaysToKeepPKThatIsNotBeingUsedOnTerminalServers = 90;

        private bool m_bCPFRulesSkipCacheOnly = false;

        private bool m_bShowCancelButton = true;

        private int m_iAutoPKManagementClientVersionsToKeep;
        private bool m_bAutoPKManagementRunIndependentOfPKUpdate;

        public bool DeleteObsoleteFiles { get; set; }

        public CacheRoles CacheRole
        {
            get { return m_oCacheRole; }
        }

        public CachePKVersionList CachePKVersionsNeeded { get; private set; }

        public bool ExtractToClientTempDirectory { get; private set; }

        #region constructors

        /// <summary>
        /// Set to true only by the constructor that takes a LogUtility without session data, and
        /// only after the chained main constructor has finished.
        /// </summary>
        bool m_bForCacheManager;

        /// <summary>
        /// Chains with an empty session, empty servers and an empty configurator ID, so the main
        /// constructor skips the authentication branch and only fills defaults.
        /// </summary>
        public AutoloaderLib( string rootDirectory )
            : this( string.Empty, string.Empty, string.Empty, string.Empty, Guid.Empty, rootDirectory )
        {
        }

        /// <summary>
        /// Same as the one-argument constructor but reuses the given logger instead of creating one
        /// for rootDirectory.
        /// </summary>
        public AutoloaderLib( string rootDirectory, LogUtility logUtility)
            : this( string.Empty, string.Empty, string.Empty, string.Empty, Guid.Empty, rootDirectory, logUtility)
        {
            m_bForCacheManager = true;
        }

        /// <summary>
        /// Forwards with an empty remote server and an empty secure service.
        /// </summary>
        [Obsolete]
        public AutoloaderLib( string sessionID, string updateServer, Guid configuratorID, String connectionString, string rootDirectory ) : this( sessionID, updateServer, string.Empty, string.Empty, configuratorID, rootDirectory )
        {
        }

        [Obsolete]
        public AutoloaderLib( string sessionID, string updateServer, Guid configuratorID, string rootDirectory ) : this( sessionID, updateServer, string.Empty, string.Empty, configuratorID, rootDirectory )
        {
        }

        /// <summary>
        /// Passes a null logger, so the main constructor creates a LogUtility for rootDirectory.
        /// </summary>
        public AutoloaderLib( string sessionID, string updateServer, string remoteServer, string secureService, Guid configuratorID, string rootDirectory )
            : this( sessionID, updateServer, remoteServer, secureService, configuratorID, rootDirectory, null )
        {
        }

        /// <summary>
        /// Main constructor that every other constructor chains into. sessionID and updateServer
        /// must not be null, because their Length is read to decide whether to authenticate.
        /// </summary>
        public AutoloaderLib( string sessionID, string updateServer, string remoteServer, string secureService, Guid configuratorID, string rootDirectory, LogUtility logUtility )
        {
            // Created first because the ApplicationName, ApplicationLogo and ApplicationIcon
            // properties read and write through it.
            BrandingConfiguration = new BrandingConfiguration();

            UserID = new Guid().ToString();
            SessionID = sessionID;
            UpdateServer = updateServer;
            RemoteServer1 = remoteServer;
            SecureService = secureService;
            ConfiguratorID = configuratorID;
            RootDirectory = rootDirectory;

            this.UserSettings = new UserSettings();
            this.m_bInternalUser = false;
            this.m_UseProfileFolderForTempDir = false;
            this.m_bProcessPKDeletes = false;
            // Defaults to the user's profile folder from the USERPROFILE environment variable;
            // this is null when the variable is not set.
            this.m_sTerminalServerDatabaseDirectory = Environment.GetEnvironmentVariable( "USERPROFILE" );
            this.m_WriteManifestDebugXmlFiles = false;
            m_sWebAuthenticationKey = "";
            m_alWebHostingServers = new System.Collections.ArrayList();
            m_SkipPKupdateForMP = false;
            m_lstCustomDatabaseNames = new List<string>();
            m_lstExcludedLocalManifestDirectories = new List<string>();
            m_lstExcludedLocalManifestFiles = new List<string>();
            m_bUpdateCustomDB = false;
            m_bUseMachineIDForCustomDBUpdates = false;
            this.m_bSkipAutoloaderAfterUpdate = true;
            this.m_bAllowConversionOfBraberenDatabase = true;
            this.SkipAutoloaderAllowRunAutoloader = true;
            this.m_bDataCacheEnabled = false;
            this.m_sDataCacheDirectory = string.Empty;
            this.m_iUpgradeButtonTimer = 5;
            this.m_bDisableBaseCampLink = false;
            this.m_bCompactAndRepairBrabeRenDBBeforeUpdate = false;
            AlwaysAcceptAvailableUpdate = false;
            SccmExceptionFiles = null;
            SccmExceptionFilePatterns = null;

            oCRC = new CRC();
            // Falls back to a new LogUtility for rootDirectory when none is given, so oLogUtil is
            // never null after construction; LoggedInRemotely depends on this when it logs
            // failures.
            oLogUtil = logUtility != null ? logUtility : new LogUtility( rootDirectory );
            
            bErrorEmailSent = false;
            m_sPortsFileDirectory = "/ports/";
            m_sEmailTo = "";
            m_sEmailServer = "";
            m_sEmailFrom = "";

            this.m_iMinutesFromWarningToShutdownForTS = 5;
            this.m_bForceTerminalServicesShutdown = false;

            // Both failure masks start at None, meaning no sections are set in either until they
            // are assigned.
            this.m_AutoloaderFailedUpdatesThatPreventLogin = AutoloaderSectionsThatCanFail.None;
            this.m_AutoloaderFailedUpdatesThatDisplayWarning = AutoloaderSectionsThatCanFail.None;

            DeleteObsoleteFiles = true;

            m_sPKUpdateFailedError = "";

            // Authentication runs only here, so setting Session_ID or Update_Server later does not
            // fetch a ticket or fill in the user name and password.
            if( SessionID.Length > 0 && updateServer.Length > 0 )
            {
                InitDataAccessModule();

                string sUser = "";

                if( GetAutheticationTicket( ref sUser ) )
                {
                    // The ticket text is split on single spaces and its first two tokens become
                    // the user name and password, so "name pwd" gives "name" and "pwd". With fewer
                    // than two tokens, or a failed ticket call, both fields stay null.
                    string[] arUserInfo = sUser.Split( ' ' );

                    if( arUserInfo != null && arUserInfo.Length > 1 )
                    {
                        sUsername = arUserInfo[0];
                        sPassword = arUserInfo[1];
                    }
                }
            }

            // Runs on every construction path, whether or not authentication happened.
            UpdateDataProviderType(true);

            UsePKPatchFiles = true;
            CachePKVersionsNeeded = null;

            DisplayGenericErrorMessage = false;
            GenericErrorMessageText = string.Empty;

            // Read after UpdateDataProviderType(true), so SetConnString is true when
            // Connection_String is still empty after that call; Connection_String must be non-null
            // here because its Length is read.
            SetConnString = Connection_String.Length <= 0;
        }

        #endregion constructors

        /// <summary>
        /// The public setter lets a caller inject a module; LoggedInRemotely then uses it instead
        /// of calling InitDataAccessModule.
        /// </summary>
        public ZALDETIA.Autoloader.DataAccessManager DataAccessModule
        {
            get { return m_oDataAccessModule; }
            set { m_oDataAccessModule = value; }
        }

        public bool IsBackupCreateEnabled
        {
            get 
            { 
                return m_bIsBackupCreateEnabled; 
            }
            set 
            { 
                m_bIsBackupCreateEnabled = value;
            }
        }

        public string User_ID
        {
            get { return UserID; }
            set { UserID = value; }
        }

        /// <summary>
        /// Write-only; LoggedInRemotely passes this value to the data access module.
        /// </summary>
        public string Session_ID
        {
            set { SessionID = value; }
        }

        public string Username
        {
            set { sUsername = value; }
        }

        public string Password
        {
            set { sPassword = value; }
        }

        /// <summary>
        /// Write-only; the parameterless LoggedInRemotely uses this field as its server.
        /// </summary>
        public string Update_Server
        {
            set { UpdateServer = value; }
        }

        public string Authenticate_Server
        {
            set { AuthenticateServer = value; }
        }

        public Guid Configurator_ID
        {
            set { ConfiguratorID = value; }
        }

        /// <summary>
        /// Has a private setter, so only code inside this class assigns it.
        /// </summary>
        public string Connection_String { get; private set; }

        public string DatabaseLocation { get; private set; }

        public DataProviderType DataProviderType
        {
            get
            {
                return m_eDataProviderType;
            }
        }

        public string BraberenDatabaseFileName
        {
            get
            {
                // This is empty when no location is known. Otherwise it is the file part only; for
                // example, "C:\Data\Braberen.sdf" gives "Braberen.sdf".
                return ( DatabaseLocation != null && DatabaseLocation.Length > 0 ) ? Path.GetFileName( DatabaseLocation ) : string.Empty;
            }
        }

        public string Remote_Server1
        {
            get { return RemoteServer1; }
            set { RemoteServer1 = value; }
        }

        public string Secure_Service
        {
            get { return SecureService; }
            set { SecureService = value; }
        }

        public string Autoloader_Service
        {
            get { return AutoloaderService; }
            set { AutoloaderService = value; }
        }

        public bool Skip_Autoloader
        {
            get { return SkipAutoloader; }
        }

        public bool AlwaysAcceptAvailableUpdate { get; private set; }

        public bool RunningOnTermSever { get; set; }

        public string GlobalCacheLocation
        {
            get { return m_sGlobalCacheLocation; }
            private set { m_sGlobalCacheLocation = value; }
        }

        public string GlobalCacheUser
        {
            get { return m_sGlobalCacheUser; }
            private set { m_sGlobalCacheUser = value; }
        }

        public string GlobalCachePassword
        {
            get { return m_sGlobalCachePassword; }
            private set { m_sGlobalCachePassword = value; }
        }

        public string GlobalCacheDomain
        {
            get { return m_sGlobalCacheDomain; }
            private set { m_sGlobalCacheDomain = value; }
        }

        public bool GlobalCacheEnabled
        {
            get { return m_bGlobalCacheEnabled; }
            private set { m_bGlobalCacheEnabled = value; }
        }
        
        public bool Skip_Autoloader_Allow_Run_Autoloader
        {
            get
            {
                return SkipAutoloaderAllowRunAutoloader;
            }
        }

        public bool Skip_Skip_Autoloader_Dialog
        {
            get
            {
                return SkipSkipAutoloaderDialog;
            }
        }

        public bool InternalUser
        {
            get { return m_bInternalUser; }
            set { m_bInternalUser = value; }
        }

        public int MinutesFromWarningToShutdownForTS
        {
            get { return m_iMinutesFromWarningToShutdownForTS; }
        }

        public bool ForceTerminalServicesShutdown
        {
            get { return m_bForceTerminalServicesShutdown; }
        }

        public string PortsFilesDirectory
        {
            get { return m_sPortsFileDirectory; }
        }

        public string EmailServer
        {
            get { return m_sEmailServer; }
        }

        public string EmailFrom
        {
            get { return m_sEmailFrom; }
        }

        public string EmailTo
        {
            get { return m_sEmailTo; }
        }

        public string PKUpdateFailedError
        {
            get { return m_sPKUpdateFailedError; }
        }

        public bool ProcessPKDeletes
        {
            get { return m_bProcessPKDeletes; }
        }

        public bool UseProfileFolderForTempDir
        {
            get
            {
                return m_UseProfileFolderForTempDir;
            }
            set
            {
                m_UseProfileFolderForTempDir = value;
            }
        }

        public bool WriteManifestDebugXmlFiles
        {
            get { return m_WriteManifestDebugXmlFiles; }
            set { m_WriteManifestDebugXmlFiles = value; }
        }

        public string TerminalServerDatabaseDirectory
        {
            get { return m_sTerminalServerDatabaseDirectory; }
            set { m_sTerminalServerDatabaseDirectory = value; }
        }

        public string WebAuthenticationKey
        {
            get { return m_sWebAuthenticationKey; }
            set { m_sWebAuthenticationKey = value; }
        }

        public bool SkipAutoloaderAfterUpdate
        {
            get
            {
                return m_bSkipAutoloaderAfterUpdate;
            }
            set
            {
                m_bSkipAutoloaderAfterUpdate = value;
            }
        }

        public bool IgnoreTempDirectories { get; set; }

        public string ApplicationName
        {
            get { return this.BrandingConfiguration.ApplicationName; }
            set { this.BrandingConfiguration.ApplicationName = value; }
        }
        public string ApplicationLogo
        {
            get { return this.BrandingConfiguration.ApplicationLogo; }
            set { this.BrandingConfiguration.ApplicationLogo = value; }
        }
        public string ApplicationIcon
        {
            get { return this.BrandingConfiguration.ApplicationIcon; }
            set
            {
                this.BrandingConfiguration.ApplicationIcon = value;

                // Only a non-empty name triggers loading. The icon is looked up under the Images
                // folder of RootDirectory, so a root of "C:\App" and a name of "app.ico" give
                // "C:\App\Images\app.ico". If the file is missing or cannot be read as an icon,
                // the exception is swallowed and ApplicationIconActual keeps its previous value,
                // which may be null.
                if( ( this.BrandingConfiguration.ApplicationIcon != null ) && ( this.BrandingConfiguration.ApplicationIcon.Length > 0 ) )
                {
                    try
                    {
                        string sICOPath = RootDirectory + @"\Images\" + this.BrandingConfiguration.ApplicationIcon;
                        if( File.Exists( sICOPath ) )
                            ApplicationIconActual = new Icon( sICOPath );
                    }
                    catch { }
                }
            }
        }

        public BrandingConfiguration BrandingConfiguration { get; private set; }

        /// <summary>
        /// Set only by the ApplicationIcon setter; CheckForBackgroundDownload puts it on its dialog
        /// when it is not null.
        /// </summary>
        public Icon ApplicationIconActual { get; private set; }

        public System.Collections.ArrayList WebHostingServers
        {
            get { return m_alWebHostingServers; }
            set { m_alWebHostingServers = value; }
        }

        public bool SkipPKUpdateForMP
        {
            get { return m_SkipPKupdateForMP; }
            set { m_SkipPKupdateForMP = value; }
        }

        public bool CustomDBUpdate
        {
            get { return m_bUpdateCustomDB; }
            set { m_bUpdateCustomDB = value; }
        }

        public bool UseMachineIDForCustomDBUpdates
        {
            get { return m_bUseMachineIDForCustomDBUpdates; }
            set { m_bUseMachineIDForCustomDBUpdates = value; }
        }

        public string MachineID
        {
            get { return m_sMachineID; }
            set { m_sMachineID = value; }
        }

        public bool DataCacheEnabled
        {
            get
            {
                return m_bDataCacheEnabled;
            }
            set
            {
                m_bDataCacheEnabled = value;
            }
        }

        public string DataCacheDirectory
        {
            get { return m_sDataCacheDirectory; }
            set { m_sDataCacheDirectory = value; }
        }

        public AutoloaderSectionsThatCanFail AutoloaderFailedUpdatesThatPreventLogin
        {
            get { return m_AutoloaderFailedUpdatesThatPreventLogin; }
            set { m_AutoloaderFailedUpdatesThatPreventLogin = value; }
        }

        public AutoloaderSectionsThatCanFail AutoloaderFailedUpdatesThatDisplayWarning
        {
            get { return m_AutoloaderFailedUpdatesThatDisplayWarning; }
            set { m_AutoloaderFailedUpdatesThatDisplayWarning = value; }
        }

        public bool CompactAndRepairBrabeRenDBBeforeUpdate { get { return m_bCompactAndRepairBrabeRenDBBeforeUpdate; } }

        public bool UserHasAccessToAllBrands
        {
            get { return m_bUserHasAccessToAllBrands; }
            set { m_bUserHasAccessToAllBrands = value; }
        }

        public int[] UserBrands
        {
            get { return m_iUserBrands; }
            set { m_iUserBrands = value; }
        }

        public bool DisableBaseCampLink
        {
            get { return m_bDisableBaseCampLink; }
            set { m_bDisableBaseCampLink = value; }
        }

        public int UpgradeButtonTimerSeconds
        {
            get { return m_iUpgradeButtonTimer; }
            set { m_iUpgradeButtonTimer = value; }
        }

        public bool BypassBaseCamp
        {
            get { return m_bBypassBaseCamp; }
            set { m_bBypassBaseCamp = value; }
        }

        public int DownloadNowButtonTimerSeconds
        {
            get { return m_iDownloadNowButtonTimerSeconds; }
            set { m_iDownloadNowButtonTimerSeconds = value; }
        }

        public int DaysToKeepPKThatIsNotBeingUsedOnTerminalServers
        {
            get { return m_iDaysToKeepPKThatIsNotBeingUsedOnTerminalServers; }
            set { m_iDaysToKeepPKThatIsNotBeingUsedOnTerminalServers = value; }
        }

        public bool EnablePKManagementOnTerminalServers
        {
            get { return m_bEnablePKManagementOnTerminalServers; }
            set { m_bEnablePKManagementOnTerminalServers = value; }
        }

        public bool UpdateNativeImages { get; set; }

        public bool BypassNativeImageVersioning { get; set; }

        public bool UsePKPatchFiles { get; private set; }

        public bool DisplayGenericErrorMessage { get; private set; }

        public string GenericErrorMessageText { get; private set; }

        public bool UseSCCM { get; set; }

        /// <summary>
        /// Both SCCM exception lists start as null in the constructor.
        /// </summary>
        protected List<string> SccmExceptionFiles { get; private set; }

        protected List<string> SccmExceptionFilePatterns { get; private set; }

        public bool ShowCancelButton
        {
            get { return m_bShowCancelButton; }
            set { m_bShowCancelButton = value; }
        }

        public bool ProcessPerformanceData
        {
            get { return m_bProcessPerformanceData; }
        }

        public string PerformanceDataURL
        {
            get { return m_sPerformanceDataURL; }
        }

        public bool ValidateCacheTotalFileSize { get; private set; }
        public bool CommandLineValidateCacheTotalFileSize { get; set; }
        /// <summary>
        /// True when either the command-line flag or the configured flag is set, so the
        /// command-line flag cannot turn off a configured true.
        /// </summary>
        public bool DoValidateCacheTotalFileSize()
        {
            return CommandLineValidateCacheTotalFileSize || ValidateCacheTotalFileSize;
        }

        public bool CPFRulesSkipCacheOnly
        {
            get { return m_bCPFRulesSkipCacheOnly; }
            set { m_bCPFRulesSkipCacheOnly = value; }
        }

        /// <summary>
        /// Lazy iterator: nothing is checked until the result is enumerated, and access is then
        /// decided by the brand fields as they are at that moment. Each item's Key is its brand ID.
        /// Suppose UserBrands is {3, 5}, the user does not have all brands, restriction is on and
        /// RestrictToBrands is {5, 7}. Then brand 5 is returned, brand 3 is dropped by the
        /// restriction and brand 7 by HasAccessToBrand.
        /// </summary>
        public System.Collections.Generic.IEnumerable<BrandVersion> GetAccessibleBrandVersions(
            BrandVersionList BrandVersions, bool RestrictToSpecifiedBrands, IEnumerable<int> RestrictToBrands
        )
        {
			foreach (BrandVersion bv in BrandVersions)
			{
				var accessible = this.HasAccessToBrand(bv.Key);

				// RestrictToBrands is read only when this flag is true, so it may be null
				// otherwise.
				if (RestrictToSpecifiedBrands)
					accessible &= RestrictToBrands.Contains(bv.Key);

				if (accessible)
					yield return bv;
			}
        }

        /// <summary>
        /// Returns true for every brand when the user has access to all brands, and for brand 0 in
        /// every case; otherwise the ID must appear in UserBrands. With UserBrands {3, 5}, brand 5
        /// gives true and brand 4 gives false; with UserBrands null, every nonzero brand gives
        /// false.
        /// </summary>
        public bool HasAccessToBrand( int BrandID )
        {
            bool bHasAccess = true;

            if (!m_bUserHasAccessToAllBrands && BrandID != 0)
            {
                bHasAccess = false;

                if (m_iUserBrands != null)
                {
                    foreach (int iBrandID in m_iUserBrands)
                    {
                        if (iBrandID == BrandID)
                        {
                            bHasAccess = true;
                            break;
                        }
                    }
                }
            }

            return bHasAccess;
        }

        public bool RunningFromService { get; set; }

        public bool SkipAutoLoaderUpdateLogging { get { return m_bSkipAutoLoaderUpdateLogging; } set { m_bSkipAutoLoaderUpdateLogging = value; } }
        /// <summary>
        /// Starts as true.
        /// </summary>
        private bool m_bSkipAutoLoaderUpdateLogging = true;
        
        public int AutoPKManagementClientVersionsToKeep { get { return m_iAutoPKManagementClientVersionsToKeep; } private set { m_iAutoPKManagementClientVersionsToKeep = value; } }

        public bool AutoPKManagementRunIndependentOfPKUpdate { get { return m_bAutoPKManagementRunIndependentOfPKUpdate; } private set { m_bAutoPKManagementRunIndependentOfPKUpdate = value; } }

        /// <summary>
        /// Same check as the two-argument overload, discarding whether the dialog was shown.
        /// </summary>
        public bool CheckForBackgroundDownload(bool HideUI)
        {
            bool notSkip;
            return CheckForBackgroundDownload(HideUI, out notSkip);
        }

        /// <summary>
        /// Returns true when the caller should skip its work because a background download looks
        /// active. A Heartbeat file in RootDirectory modified less than 10 minutes ago counts as
        /// active, and a missing or older file returns false. With HideUI set, the method returns
        /// true at once without showing anything. Otherwise a dialog decides: OK returns false and
        /// any other result returns true.
        /// </summary>
        public bool CheckForBackgroundDownload( bool HideUI, out bool UIShown )
        {
            bool bSkip = false;
            UIShown = false;

            try
            {
                FileInfo oInfo = new FileInfo( RootDirectory + @"\Heartbeat" );
                if( oInfo.Exists )
                {
                    // Compares local time with LastWriteTime: a write 9 minutes ago counts as
                    // recent and one 10 minutes ago does not. A write time in the future gives a
                    // negative difference, which also counts as recent.
                    if( DateTime.Now.Subtract( oInfo.LastWriteTime ).TotalMinutes < 10 )
                    {
                        if( HideUI )
                            return true;

                        RunningInBackgroundDialog oDialog = new RunningInBackgroundDialog( RootDirectory, oInfo );

                        if( ApplicationIconActual != null )
                            oDialog.Icon = ApplicationIconActual;

                        bSkip = !( oDialog.ShowDialog() == DialogResult.OK );
                        oDialog.Dispose();
                        // Set only after the dialog closes; if an exception is swallowed below,
                        // UIShown and the return value keep whatever values they had before it.
                        UIShown = true;
                    }
                }
            }
            catch { }

            return bSkip;
        }

        /// <summary>
        /// Checks against UpdateServer, which stays null or empty if it was never set.
        /// </summary>
        public bool LoggedInRemotely()
        {
            return LoggedInRemotely( UpdateServer );
        }

        /// <summary>
        /// Returns the data access module's answer for SessionID on the given server. Any exception
        /// is logged and turned into false, so a false result does not distinguish a logged-out
        /// session from a failed check.
        /// </summary>
        public bool LoggedInRemotely( string bestServer )
        {
            bool bLoggedIn = false;

            try
            {
                // Creates the module on first use when neither the constructor nor the
                // DataAccessModule setter supplied one.
                if( m_oDataAccessModule == null )
                    InitDataAccessModule();

                bLoggedIn = m_oDataAccessModule.IsLoggedInRemotely( bestServer, SessionID );
            }
            catch (WebException e)
            {
                oLogUtil.PostMessage("Failed verification of remote login", "AutoloaderLib.LoggedInRemotely");

                if ( e.Response != null )
                {
                    switch ( ((HttpWebResponse)e.Response).StatusCode )
                    {  
                        case System.Net.HttpStatusCode.NotFound:
                            break;
                        case System.Net.HttpStatusCode.MethodNotAllowed:
                            break;
                    }
                }

                return false;
            }
            catch ( Exception )
            {
                oLogUtil.PostMessage("Failed verification of remote login", "AutoloaderLib.LoggedInRemotely");
                return false;
            }

            return bLoggedIn;
        }
    }
}
