/*
 * Holds the settings for one of the PKTools applications. It starts from hard-coded defaults, then
 * overwrites them from an XML string that the Encryption helper builds from the application
 * folder's config files, and optionally from per-culture files. A caller constructs the object,
 * which applies the defaults, and must then call LoadConfiguration before the properties reflect
 * the configuration; LoadLocalizedConfiguration and SetBrandInformation can follow. All XML goes
 * through LoadConfigsFromXML, ProcessConfigTree and ProcessConfigNode, where each recognised
 * attribute on the root element or its direct children writes one field, so later attributes
 * overwrite earlier ones. LoadConfiguration also decides which local Braberen database file to
 * use, including a per-user folder in terminal sessions.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.IO;
using TormeVex;
using ZALDETIA.ApplicationConfiguration;
using TormeVex.TerminalServer;
using System.Data.SqlClient;
using TormeVex.Security;
using Brands = TormeVex.Brands;

namespace WeltaRia
{
    /// <summary>
    /// Besides its own fields, an instance can change shared state: a
    /// ForceTerminalSessionForTesting attribute sets a flag reached through the TerminalServer type
    /// name, so the change outlives this object and affects every later TerminalServer check in the
    /// process.
    /// </summary>
    public class PKToolsConfig : ILoginConfiguration
    {
        /// <summary>
        /// Identifies which application owns this configuration; it is stored at construction and
        /// only read back through ApplicationType. The last three members are aliases with the same
        /// values as TestHarness, Editor and BOMGenerator, so comparisons treat an alias and its
        /// original as equal and a switch cannot list both as separate cases.
        /// </summary>
        public enum PKTools
        {
            /// <summary>
            /// Zero is the default of any PKTools variable, so an uninitialised value reads as
            /// NotSet.
            /// </summary>
            NotSet = 0,
            TestHarness = 1,
            Editor = 2,
            BOMGenerator = 3,
            CreateLocal = 4,
            PKAutomation = 5,
            ParadigmPlus = 6,
            BUSINESS_LOGIC = 7,
            PKTestHarness = TestHarness,
            PKToolsEditor = Editor,
            BomGenerator = BOMGenerator,
        }

        #region private variables

        /// <summary>
        /// Set once by either constructor and never changed afterwards.
        /// </summary>
        PKTools m_eAppl;
        /// <summary>
        /// Records whether EnablePOTab appeared in the XML, so callers can tell an explicit false
        /// from the default false through EnablePOTabSet.
        /// </summary>
        bool m_EnablePOTabSet;
        bool m_EnablePOTab;
        string m_sPOLineControlAssembly;
        string m_sPOLineControlClass;
        string m_sPOLineControlAssemblyPath;
        /// <summary>
        /// Filled by converting the attribute text to an integer and casting it, so any number is
        /// accepted even when it matches no named ManufacturerMeasurementTypes value.
        /// </summary>
        ManufacturerMeasurementTypes m_eBackendType;
        /// <summary>
        /// Only reported when m_DisplayTypeSet is true; otherwise DisplayMeasurementType returns
        /// the backend type instead.
        /// </summary>
        ManufacturerMeasurementTypes m_eDisplayType;
        bool m_BackendTypeSet;
        bool m_DisplayTypeSet;
        bool m_bDisplayCultureSelection;
        string m_sDefaultCultureOption;
        /// <summary>
        /// Grows by one entry for every CultureSelectionOption attribute met, across all loads;
        /// only SetDefaultValues creates it and nothing clears it, so repeated loads can leave
        /// duplicate entries.
        /// </summary>
        List<string> m_lCultureOptions;
        bool m_bEnableRoomConfigurator;
        bool bShowEDIMenu;
        bool bPreferencesFilterVisble;
        bool m_bUseTemplateEnhancements;
        /// <summary>
        /// Unbranded connection string from the SqlServerConnectionString attribute;
        /// SetBrandInformation derives pplusConnectionString from it, and only that attribute ever
        /// replaces it.
        /// </summary>
        string m_sMainPPlusConnectionString;
        /// <summary>
        /// Working connection string, equal to the main one after loading and replaced when a brand
        /// is selected; PPlusConnectionString, ParadigmPlusDBName, ParadigmPlusDBServer and
        /// PKHistoryConnectionString all read it.
        /// </summary>
        string pplusConnectionString;
        string braberenConnectionString;
        string integrationConnectionString;
        string sNonConfiguredConnectionString;
        string m_sPPlusPartsConnectionString;
        string m_sPPlusUserDataConnectionString;
        bool m_bEnableTranslator;
        string m_sTranslatorDefaultCulture;
        /// <summary>
        /// Collects every TranslatorCulture attribute in the same appending way as
        /// m_lCultureOptions.
        /// </summary>
        List<string> m_lTranslatorCultures;
        bool m_bEnable3DWebDrawing;
        bool m_bEnableFractionalQuantityParts;
        int m_nMaxTreeTags;
        bool m_bUseExtendedMullDatabaseStructure;
        string m_sClientOverrideNamePlural;
        string m_sClientOverrideNameSingular;
        bool m_UseProductGroupDates;
        bool m_UsePreferenceGroups;
        bool m_bEnableBrands;
        string m_sDiffViewerApplication;
        string m_sDiffViewerParameters;
        string m_sSecureService;
        string m_sRemoteServer1;
        string m_sRemoteServer2;
        string m_sRemoteServer3;
        string m_sRemoteServer4;
        string m_sWebAuthenticationKey;
        string m_sAutoloaderService;
        string m_sHelpLogo;
        bool m_HideFENMEROLogo;
        /// <summary>
        /// Starts at -1 and is replaced only by a value int.Parse accepts, so a missing or
        /// malformed attribute leaves the previous value.
        /// </summary>
        int m_iDaysToWarnBeforePasswordExpiration;
        string m_sPasswordExpirationApproachingMessage;
        string m_sPasswordExpiredMessage;
        bool m_PasswordExpirationDisallowsLocalLogon;
        string m_sSplashImage;
        /// <summary>
        /// Full path of the local Braberen database file, assigned only by LoadConfiguration and
        /// null until it runs.
        /// </summary>
        string m_sBrabeRenMDB;
        /// <summary>
        /// Gates the terminal-session check in LoadConfiguration; while it is false,
        /// m_IsTerminalSession is never evaluated and stays false.
        /// </summary>
        bool m_UseSharedAppFolderForTerminalServices;
        /// <summary>
        /// Starts as the USERPROFILE environment value. It can be replaced by the
        /// TerminalServerDatabaseDirectory attribute and later by TerminalServerPaths.xml, and the
        /// last of these to run wins.
        /// </summary>
        string m_sTerminalServerDatabaseDirectory;
        bool m_IsTerminalSession;
        bool m_bCreateLocalUseBulkInsertVisible;
        int m_iCreateLocalSqlCommandTimeout;
        bool m_bUseBizSegmentProductGroupEnhancements;
        bool m_bShowBizSegmentsOnProductGroupScreen;
        
        /// <summary>
        /// Flag for editable MDLs and EDMLs
        /// </summary>
        bool m_bEnableEDMLDesigner;
        /// <summary>
        /// Flag to determine which main form will appear when user is able to successfully login
        /// </summary>
        bool m_bShowLocalLogin;

        /// <summary>
        /// Flag that hides the 'Change Password' option from the login screen
        /// </summary>
        bool m_bHideChangePasswordOption;

        /// <summary>
        /// Flag to allow for a user to change an expired password while logging in
        /// </summary>
        bool m_bAllowChangeExpiredPassword;

        /// <summary>
        /// Number of days prior to forced password expiration for internal Windows accounts
        /// </summary>
        private int m_iPasswordExpirationDaysInternal;

        /// <summary>
        /// Number of days prior to forced password expiration for external accounts
        /// </summary>
        private int m_iPasswordExpirationDaysExternal;

        /// <summary>
        /// Flag that indicates if the Pricing module is enabled or not
        /// </summary>
        bool m_bEnablePricingProfiles;

        /// <summary>
        /// Path of the application 
        /// </summary>
        string m_sAppPath;

        /// <summary>
        /// Both stay null unless the matching attribute appears; this class only stores the names.
        /// </summary>
        public string PKToolsCustomLogicAssembly { get; private set; }
        public string PKToolsCustomLogicClass { get; private set; }
        #endregion

        /// <summary>
        /// The supplied folder becomes the application path, used to find the config files and as
        /// the SplashImage base. SetDefaultValues does not touch m_sAppPath, so the order of the
        /// two steps does not matter here.
        /// </summary>
        public PKToolsConfig(PKTools WhichApp, string AppPath)
        {
            m_eAppl = WhichApp;
            SetDefaultValues();

            m_sAppPath = AppPath;
        }

        /// <summary>
        /// GetType rather than typeof means that, for a subclass defined in another assembly, the
        /// folder of that subclass's assembly becomes the application path.
        /// </summary>
        public PKToolsConfig(PKTools WhichApp)
        {
            m_eAppl = WhichApp;
            SetDefaultValues();

            m_sAppPath = System.IO.Path.GetDirectoryName(this.GetType().Assembly.Location);
        }

        #region ILoginConfiguration Members

        /// <summary>
        /// Starts true through its initializer and, unlike most fields, is not reset in
        /// SetDefaultValues; only a VersionValidationIsHardWarning attribute changes it.
        /// </summary>
        private Boolean m_bVersionValidationIsHardWarning = true;

        #endregion

        #region default values

        /// <summary>
        /// Gives the configurable fields and settable properties their starting values;
        /// ProcessConfigNode later overwrites only those whose attributes appear. Members this
        /// method leaves out, such as m_bEnableEDMLDesigner, EnablePOFunctionality or
        /// PTreeTemplateDefaultsReadOnly, keep the language default of false, zero or null.
        /// </summary>
        private void SetDefaultValues()
        {
            // GetEnvironmentVariable returns null when USERPROFILE is undefined, and the value
            // then stays null until an attribute or TerminalServerPaths.xml supplies a directory.
            m_sTerminalServerDatabaseDirectory = Environment.GetEnvironmentVariable("USERPROFILE");
            m_sHelpLogo = null;
            m_EnablePOTab = false;
            m_EnablePOTabSet = false;
            m_sPOLineControlAssembly = null;
            m_sPOLineControlAssemblyPath = null;
            m_sPOLineControlClass = null;
            m_eDisplayType = ManufacturerMeasurementTypes.Undefined;
            m_eBackendType = ManufacturerMeasurementTypes.Undefined;
            m_BackendTypeSet = false;
            m_DisplayTypeSet = false;
            DebugAppPath = null;
            DebugConfiguratorFromProjectsDirectory = false;
            m_bEnableRoomConfigurator = false;
            m_bDisplayCultureSelection = false;
            m_lCultureOptions = new List<String>();
            m_sDefaultCultureOption = String.Empty;
            bShowEDIMenu = false;
            bPreferencesFilterVisble = false;
            m_bUseTemplateEnhancements = false;
            m_sMainPPlusConnectionString = null;
            pplusConnectionString = null;
            braberenConnectionString = null;
            integrationConnectionString = null;
            sNonConfiguredConnectionString = null;
            m_sPPlusPartsConnectionString = null;
            m_sPPlusUserDataConnectionString = null;
            // This is the only auto-property flag given a default of true, so a configuration must
            // say false explicitly to turn it off.
            QATemplateDefaultsReadOnly = true;
            m_bEnableTranslator = false;
            m_sTranslatorDefaultCulture = String.Empty;
            m_lTranslatorCultures = new List<string>(0);
            m_bUseBizSegmentProductGroupEnhancements = false;
            m_bShowBizSegmentsOnProductGroupScreen = false;
            m_nMaxTreeTags = 20;
            QAAssignmentGridSizeLimit = 200000;
            m_bUseExtendedMullDatabaseStructure = false;
            ShowWindowGroupDimensionLevel = false;
            // Wording used when no ClientOverridePlural or ClientOverrideSingular attribute is
            // present; an attribute replaces the whole word.
            m_sClientOverrideNamePlural = "Clients";
            m_sClientOverrideNameSingular = "Client";
            m_UseProductGroupDates = false;
            m_UsePreferenceGroups = false;
            m_bEnableRoomConfigurator = false;         
            m_bEnableBrands = false;        
            m_sDiffViewerApplication = string.Empty;
            m_sDiffViewerParameters = string.Empty;
            m_sSecureService = "";
            m_sAutoloaderService = "";
            m_sRemoteServer1 = "";
            m_sRemoteServer2 = "";
            m_sRemoteServer3 = "";
            m_sRemoteServer4 = "";
            m_sWebAuthenticationKey = "";
            m_HideFENMEROLogo = false;
            m_iDaysToWarnBeforePasswordExpiration = -1;
            // The #DAYS# token is stored as written; nothing in this class substitutes it, and a
            // PasswordExpirationApproachingMessage attribute replaces the whole text.
            m_sPasswordExpirationApproachingMessage = "You have #DAYS# until your password expires. Please change your password.";
            m_sPasswordExpiredMessage = "Your password has expired. Please change your password.";
            m_PasswordExpirationDisallowsLocalLogon = false;
            m_bEnable3DWebDrawing = false;
            m_bEnableFractionalQuantityParts = false;
            m_sSplashImage = null;
            m_bCreateLocalUseBulkInsertVisible = false;
            // Kept when the CreateLocalSqlCommandTimeout attribute is absent or does not parse as
            // an integer.
            m_iCreateLocalSqlCommandTimeout = 120;
            UseRoslynCompiler = false;
            m_bShowLocalLogin = false;
            m_bHideChangePasswordOption = false;
            m_bAllowChangeExpiredPassword = false;
            // 90 is also the value put back when a configured expiration day count parses to a
            // negative number.
            m_iPasswordExpirationDaysInternal = 90;
            m_iPasswordExpirationDaysExternal = 90;
            m_EnablePKConformanceTesting = true;
            m_SavePKConformanceTestingResults = true;
            TargetLinesPerGeneratedSubroutine = 600;
            ChangeControlLogLevelPKEditor = 1;
            ChangeControlLogLevelBOMGenerator = 1;
            NomenclatureBrandQuestionName = "Brand";
            DefineNomenclaturesForProductSearch = false;
            DefineNomenclaturesForAssessment = false;
            SystemNameCustomerIntegrationID2 = "ID";
            ForgotPasswordURL = string.Empty;
            EnableExtraQuestionFields = false;
            EntryDoorDefinitionsReadOnly = false;
            ShowQuestionSnapshots = false;
            AllowLooks = false;
            m_bEnablePricingProfiles = false;
        } //end of SetDefaultValues

        #endregion

        #region Load configuration

        /// <summary>
        /// Reads the main configuration only when pktools.config.enc exists directly in the
        /// application path; without that file every setting keeps its default, but the Braberen
        /// file is still chosen below. Call it once after construction; calling it again applies
        /// the XML again over the current values, so list settings gain more entries.
        /// </summary>
        public void LoadConfiguration()
        {
            // permConfigLoc first names the folder holding the config files and is later reused as
            // the folder searched for the Braberen database.
            String permConfigLoc = m_sAppPath; // default to the local directory

            if (File.Exists(Path.Combine(permConfigLoc, "pktools.config.enc")))
            {
                string configPath = Path.Combine(permConfigLoc, "pktoolsIP.config");

                string xmlDoc;

                Encryption enc = new Encryption();

                string encryptpattern = "*.config.enc";
                DirectoryInfo di = new DirectoryInfo(permConfigLoc);
                // GetFiles with only a pattern searches the top folder alone, so config files in
                // subfolders are ignored.
                FileInfo[] aconfigFiles = di.GetFiles(encryptpattern);
                FileInfo[] nconfigFiles = di.GetFiles("*.config");

                // The encrypted files and the plain *.config files each pass through
                // GetOrderedConfigFiles with their own prefix and extension. DecryptAndUpdateIP
                // then turns the two lists into the single XML string applied next.
                xmlDoc = enc.DecryptAndUpdateIP(Encryption.GetOrderedConfigFiles(aconfigFiles, "pktools",".config.enc"), Encryption.GetOrderedConfigFiles(nconfigFiles,"pktoolsIP",".config"));
                
                // XmlDocument.LoadXml throws XmlException for malformed text, and that exception
                // leaves this method before the Braberen path is set.
                LoadConfigsFromXML(xmlDoc);
            }


            // BraberenPath (DebugAppPath) only redirects the search for the local Braberen
            // database. The config files are still read from the application path. This check must
            // come after LoadConfigsFromXML, since that is where DebugAppPath is set.
            if (OverrideBrabeRenPath != null
                && OverrideBrabeRenPath.Length > 0)
            {
                // Only a non-empty override replaces the folder; an empty BraberenPath attribute
                // leaves the application path in use.
                permConfigLoc = OverrideBrabeRenPath;
            }

            // A .sdf file takes precedence. The .mdb path is assigned without an existence check,
            // so LocalBrabeRenDatabase names a .mdb file in that folder whether or not one is
            // there.
            if (File.Exists(Path.Combine(permConfigLoc, "Braberen.sdf")))
            {
                m_sBrabeRenMDB = Path.Combine(permConfigLoc, "Braberen.sdf");
            }
            else
            {
                m_sBrabeRenMDB = Path.Combine(permConfigLoc, "Braberen.mdb");
            }

            // The terminal server redirection only runs when the config enables it. It runs after
            // the Braberen path has been chosen above, so in a terminal session it overrides
            // that choice with the per-user directory.
            if (m_UseSharedAppFolderForTerminalServices)
            {
                // The XML has already been applied by now, so a ForceTerminalSessionForTesting
                // attribute has set its TerminalServer flag before this call runs.
                m_IsTerminalSession = TerminalServer.IsTerminalSession();
                if (m_IsTerminalSession)
                {
                    // This is passed permConfigLoc, which may already be the BraberenPath
                    // override, so TerminalServerPaths.xml is looked up beside that directory
                    // rather than beside the application.
                    FindTerminalServicesDatabaseDirectory(permConfigLoc);

                    // Same .sdf-before-.mdb choice as above, made against the per-user directory.
                    // That directory is still the USERPROFILE default if neither the attribute nor
                    // TerminalServerPaths.xml supplied one.
                    if (System.IO.File.Exists(Path.Combine(m_sTerminalServerDatabaseDirectory, "Braberen.sdf")))
                    {
                        m_sBrabeRenMDB = Path.Combine(m_sTerminalServerDatabaseDirectory, "Braberen.sdf");
                    }
                    else
                    {
                        m_sBrabeRenMDB = Path.Combine(m_sTerminalServerDatabaseDirectory, "Braberen.mdb");
                    }
                }
            }

        } //end of LoadConfiguration

        /// <summary>
        /// Applies culture-specific values on top of those already loaded, so it belongs after
        /// LoadConfiguration: scalar attributes found here overwrite earlier ones and list
        /// attributes append. Path.Combine throws ArgumentNullException for a null culture.
        /// </summary>
        public void LoadLocalizedConfiguration(string culture)
        {
            // The Localizations path is relative, so it resolves against the process's current
            // directory rather than against ApplicationPath.
            DirectoryInfo localizationDirectory = new DirectoryInfo(Path.Combine("Localizations", culture));

            if (localizationDirectory.Exists)
            {
                FileInfo[] aconfigFiles = localizationDirectory.GetFiles("*.config.enc");
                // Nothing is loaded when the folder is missing, holds no encrypted files, or
                // GetOrderedConfigFiles returns null or an empty list.
                if (aconfigFiles.Length > 0)
                {
                    List<FileInfo> orderedLoclConfigs = Encryption.GetOrderedConfigFiles(aconfigFiles, "pktools", ".config.enc", true);

                    if (orderedLoclConfigs != null && orderedLoclConfigs.Count > 0)
                    {

                        // An empty list stands in for the plain-config argument, so only the
                        // encrypted files in the culture folder contribute.
                        string xmlDoc = new Encryption().DecryptAndUpdateIP(orderedLoclConfigs, new List<FileInfo>());

                        LoadConfigsFromXML(xmlDoc);
                    }
                }
            }
        }

        /// <summary>
        /// assign connectionstrings based on whether the selectedbrand is an alternate brand or the core database
        /// </summary>
        /// <param name="SelectedBrand">Brand that was selected for login</param>
        public void SetBrandInformation(Brands.Brand SelectedBrand)
        {
            // A null brand is treated like the main database, so passing null restores the
            // unbranded string after a branded one was chosen. Only pplusConnectionString changes,
            // so ParadigmPlusConnectionString and MainParadigmPlusDBName keep reporting the main
            // database.
            if ((SelectedBrand == null) || (SelectedBrand.IsMainDB))
                this.pplusConnectionString = m_sMainPPlusConnectionString;
            else
            {//pass the database name from selectedbrands to the adjusted pplus connection string
                // The branded string is built from m_sMainPPlusConnectionString rather than from
                // the current pplusConnectionString, so selecting one brand after another starts
                // from the main string each time.
                this.pplusConnectionString = Brands.Brand.CreateBrandedParadigmPlusConnectionStringFromParadigmPlusConnectionString(this.m_sMainPPlusConnectionString, SelectedBrand.DatabaseName);
            }
        }
        #endregion

        #region Properties

        public PKTools ApplicationType
        {
            get { return m_eAppl; }
        }

        public string LocalBrabeRenDatabase
        {
            get
            {
                return m_sBrabeRenMDB;
            }
        }

        public string SplashImage
        {
            get
            {
                string sSplashImagePath = m_sSplashImage;

                // The path is rebuilt on every read. An empty setting falls back to
                // images\splash.bmp under the chosen base folder.
                if (string.IsNullOrEmpty(sSplashImagePath))
                {
                    sSplashImagePath = "images\\splash.bmp";
                }
                else if (sSplashImagePath[0] == Path.DirectorySeparatorChar)
                {
                    // One leading separator is stripped because Path.Combine returns its second
                    // argument unchanged when that argument is rooted. For example,
                    // \images\logo.bmp with ApplicationPath C:\App becomes C:\App\images\logo.bmp,
                    // while a drive-qualified value such as D:\logo.bmp is still returned
                    // unchanged.
                    sSplashImagePath = sSplashImagePath.Substring(1);
                }

                // DebugAppPath (from BraberenPath) overrides the application folder as the base
                // when it is set.
                return Path.Combine(
                    string.IsNullOrEmpty(this.DebugAppPath) ? this.ApplicationPath : this.DebugAppPath
                    , sSplashImagePath);
            }
        }

        /// <summary>
        /// AllowMultipleSessions, LastLoginDayLimit and SkipAutoLoaderUpdate return fixed values
        /// that no configuration attribute changes.
        /// </summary>
        public bool AllowMultipleSessions
        {
            get { return true; }
        }

        public int LastLoginDayLimit
        {
            get { return 1000; }
        }

        public bool UseSharedAppFolderForTerminalServices
        {
            get { return m_UseSharedAppFolderForTerminalServices; }
        }

        /// <summary>
        /// False unless LoadConfiguration ran with UseSharedAppFolderForTerminalServices enabled,
        /// even when the process really is in a terminal session.
        /// </summary>
        public bool IsTerminalSession
        {
            get { return m_IsTerminalSession; }
        }

        public string TerminalServerDatabaseDirectory
        {
            get { return m_sTerminalServerDatabaseDirectory; }
        }

        public int DaysToWarnBeforePasswordExpiration
        {
            get { return m_iDaysToWarnBeforePasswordExpiration; }
        }

        public string PasswordExpirationApproachingMessage
        {
            get { return m_sPasswordExpirationApproachingMessage; }
        }

        public string PasswordExpiredMessage
        {
            get { return m_sPasswordExpiredMessage; }
        }

        public bool PasswordExpirationDisallowsLocalLogon
        {
            get { return m_PasswordExpirationDisallowsLocalLogon; }
        }

        public string HelpLogo { get { return m_sHelpLogo; } }
        public bool HideFENMEROLogo { get { return m_HideFENMEROLogo; } }
        public bool SkipAutoLoaderUpdate { get { return false; } }
        public bool DisplayCultureSelection { get { return m_bDisplayCultureSelection; } }
        
        /// <summary>
        /// Returns the list object itself, so entries a caller adds or removes are seen by this
        /// instance and by every later reader.
        /// </summary>
        public List<string> CultureOptions { get { return m_lCultureOptions; } }
        public string DefaultCultureOption { get { return m_sDefaultCultureOption; } }
        public bool EnableRoomConfigurator { get { return m_bEnableRoomConfigurator; } }

        public ManufacturerMeasurementTypes BackendMeasurementType { get { return m_eBackendType; } }
        /// <summary>
        /// The ...Set flags tell an explicitly configured measurement type apart from the Undefined
        /// default.
        /// </summary>
        public bool BackendMeasurementTypeSet { get { return m_BackendTypeSet; } }

        public ManufacturerMeasurementTypes DisplayMeasurementType
        {
            get
            {
                // Display falls back to the backend type, so a configuration that names only the
                // backend type reports it for both.
                return (m_DisplayTypeSet ? m_eDisplayType : BackendMeasurementType);
            }
        }
        public bool DisplayMeasurementTypeSet { get { return m_DisplayTypeSet; } }
        public bool EnablePOTabSet { get { return m_EnablePOTabSet; } }
        public bool EnablePOTab { get { return m_EnablePOTab; } }
        public string POLineControlAssembly { get { return m_sPOLineControlAssembly; } }
        public string POLineControlClass { get { return m_sPOLineControlClass; } }
        public string POLineControlAssemblyPath { get { return m_sPOLineControlAssemblyPath; } }
        public bool EnableTranslator { get { return m_bEnableTranslator; } }
        public bool UseExtendedMullDatabaseStructure { get { return m_bUseExtendedMullDatabaseStructure; } }
        public bool ShowWindowGroupDimensionLevel { get; private set; }
        public string TranslatorDefaultCulture { get { return m_sTranslatorDefaultCulture; } }
        public List<String> TranslatorCultures { get { return m_lTranslatorCultures; } }
        public string ClientOverrideNameSingular { get { return m_sClientOverrideNameSingular; } }
        public string ClientOverrideNamePlural { get { return m_sClientOverrideNamePlural; } }
        public bool UsePreferenceGroups { get { return m_UsePreferenceGroups; } }
        public bool UseProductGroupDates { get { return m_UseProductGroupDates; } }
        public bool UseBizSegmentProductGroupEnhancements { get { return m_bUseBizSegmentProductGroupEnhancements; } }
        public bool ShowBizSegmentsOnProductGroupScreen { get { return m_bShowBizSegmentsOnProductGroupScreen; } }
        public string NonConfiguredConnectionString { get { return sNonConfiguredConnectionString; } }
        public string IntegrationConnectionString { get { return integrationConnectionString; } }
        public string BraberenConnectionString { get { return braberenConnectionString; } }
        public string PPlusConnectionString { get { return pplusConnectionString; } }
        /// <summary>
        /// ParadigmPlusConnectionString returns the main, unbranded string, whereas
        /// PPlusConnectionString returns the brand-adjusted working one.
        /// </summary>
        public string ParadigmPlusConnectionString { get { return m_sMainPPlusConnectionString; } }
        public string PartsConnectionString { get { return m_sPPlusPartsConnectionString; } }
        public string PPlusUserDataConnectionString { get { return m_sPPlusUserDataConnectionString; } }
        public bool PreferencesFilterVisible { get { return bPreferencesFilterVisble; } }
        public bool UseTemplateEnhancements { get { return m_bUseTemplateEnhancements; } }
        public int MaxTreeTags { get { return m_nMaxTreeTags; } }
        public int QAAssignmentGridSizeLimit { get; private set; }
        public bool EDIVisible { get { return bShowEDIMenu; } }
        public bool EnableBrands { get { return m_bEnableBrands; } }
        public string DiffViewerApplication { get { return m_sDiffViewerApplication; } }
        public string DiffViewerParameters { get { return m_sDiffViewerParameters; } }


        /// <summary>
        /// Parsed again from the working connection string on each read, so it follows the latest
        /// SetBrandInformation call.
        /// </summary>
        public string ParadigmPlusDBName
        {
            get { return GetParadigmPlusDBNameFromConnectionString(this.pplusConnectionString); }
        }

        public string MainParadigmPlusDBName
        {
            get { return GetParadigmPlusDBNameFromConnectionString(this.m_sMainPPlusConnectionString); }
        }

        /// <summary>
        /// Returns the value of the Initial Catalog (or Database) keyword, or an empty string when
        /// the connection string names no catalog. SqlConnectionStringBuilder throws
        /// ArgumentException for keywords it does not recognise.
        /// </summary>
        public static string GetParadigmPlusDBNameFromConnectionString(string ConnectionString)
        {
            return new SqlConnectionStringBuilder(ConnectionString).InitialCatalog;
        }

        public string ParadigmPlusDBServer
        {
            get
            {
                // Server of the brand-adjusted working string, parsed on each read.
                return new SqlConnectionStringBuilder(this.pplusConnectionString).DataSource;
            }
        }

        public string BrabeRenDBName
        {
            // Parsed from the BrabeRenConnectionString attribute, which is separate from the local
            // database file reported by LocalBrabeRenDatabase.
            get { return new SqlConnectionStringBuilder(this.braberenConnectionString).InitialCatalog; }
        }

        public string SecureService { get { return m_sSecureService; } }
        public string AutoloaderService { get { return m_sAutoloaderService; } }
        public string RemoteServer1 { get { return m_sRemoteServer1; } }
        public string RemoteServer2 { get { return m_sRemoteServer2; } }
        public string RemoteServer3 { get { return m_sRemoteServer3; } }
        public string RemoteServer4 { get { return m_sRemoteServer4; } }
        public string WebAuthenticationKey { get { return m_sWebAuthenticationKey; } }
        /// <summary>
        /// OverrideBrabeRenPath simply exposes DebugAppPath, which is read from the
        /// BraberenPath attribute.
        /// </summary>
        public string OverrideBrabeRenPath { get { return DebugAppPath; } }
        /// <summary>
        /// Stored from its attribute with bool.Parse; this class does not act on it.
        /// </summary>
        public bool DebugConfiguratorFromProjectsDirectory { get; private set; }
        public bool CreateLocalUseBulkInsertVisible { get { return m_bCreateLocalUseBulkInsertVisible; } }
        public int CreateLocalSqlCommandTimeout { get { return m_iCreateLocalSqlCommandTimeout; } }
        public bool EnableEDMLDesigner { get { return m_bEnableEDMLDesigner; } }
        public bool VersionValidationIsHardWarning { get { return m_bVersionValidationIsHardWarning; } }
        public bool ShowLocalLogin { get { return m_bShowLocalLogin; } }
        public bool HideChangePasswordOption { get { return m_bHideChangePasswordOption; } }
        public bool AllowChangeExpiredPassword { get { return m_bAllowChangeExpiredPassword; } }
        /// <summary>
        /// Both day counts are 90 unless configured. A negative configured value is reset to 90,
        /// while an unparsable one becomes 0.
        /// </summary>
        public int PasswordExpirationDaysInternal { get { return m_iPasswordExpirationDaysInternal; } }
        public int PasswordExpirationDaysExternal { get { return m_iPasswordExpirationDaysExternal; } }
        public int TargetLinesPerGeneratedSubroutine { get; private set; }
        public bool EnablePOFunctionality { get; private set; }
        public bool RunInRetailMode { get; private set; }
        /// <summary>
        /// These two flags are set to true by their initializers and again in SetDefaultValues.
        /// Their attributes change them only when the value parses, so a malformed value keeps the
        /// previous setting.
        /// </summary>
        public bool EnablePKConformanceTesting { get { return m_EnablePKConformanceTesting; } }
        private Boolean m_EnablePKConformanceTesting = true;
        public bool SavePKConformanceTestingResults { get { return m_SavePKConformanceTestingResults; } }
        private Boolean m_SavePKConformanceTestingResults = true;
        public bool UseRoslynCompiler { get; private set; }
        public bool ManufacturerBrandConfiguration { get; private set; }
        public string ManufacturerBrandsParadigmPlusConnection { get; private set; }
        public bool EnableBrandFiltering { get; private set; }
        public bool LockDownUserInTestHarness { get; private set; }
        public bool ValidationForBrandChange { get; private set; }
        /// <summary>
        /// Defaults to true in SetDefaultValues, whereas PTreeTemplateDefaultsReadOnly gets no
        /// default and starts false.
        /// </summary>
        public bool QATemplateDefaultsReadOnly { get; private set; }
        public bool UsePKHistoryDatabase { get; private set; }

        public string PKHistoryConnectionString 
        {
            get
            {
                if (UsePKHistoryDatabase == true)
                {
                    // The history database is found by appending History to the working string's
                    // catalog on the same server. For example, Initial Catalog=PKData becomes
                    // PKDataHistory. ToString emits the builder's own keyword forms, so the result
                    // can differ textually from the input even where the values agree.
                    var pkConn = new System.Data.SqlClient.SqlConnectionStringBuilder(this.PPlusConnectionString);
                    pkConn.InitialCatalog = pkConn.InitialCatalog + "History";
                    return pkConn.ToString();
                }
                else
                {
                    // Without the flag, the working connection string itself is returned, so
                    // history shares the current brand's database.
                    return PPlusConnectionString;
                }
            } 
        }

        public bool DisableSourceCodeComments { get; private set; }
        public int ChangeControlLogLevelPKEditor { get; private set; }
        public int ChangeControlLogLevelBOMGenerator { get; private set; }
        public string NomenclatureBrandQuestionName { get; private set; }
        public bool DefineNomenclaturesForProductSearch { get; private set; }
        public bool DefineNomenclaturesForAssessment { get; private set; }
        public string SystemNameCustomerIntegrationID2 { get; private set; }
        public string DebugAppPath { get; private set; }
        public string ForgotPasswordURL { get; private set; }
        public bool PTreeTemplateDefaultsReadOnly { get; private set; }
        public bool EnableExtraQuestionFields { get; private set; }
        public bool EnablePricingProfiles { get { return m_bEnablePricingProfiles; } }
        public bool EntryDoorDefinitionsReadOnly { get; private set; }
        public bool ShowQuestionSnapshots { get; private set; }
        public bool AllowLooks { get; private set; }
        public string ApplicationPath { get { return m_sAppPath; } }
        public bool ActionCodesVisible { get; private set; }
        public bool SyncDiscountsAndChargesDataToERP { get; private set; }
        public bool Enable3DWebDrawing { get { return m_bEnable3DWebDrawing; } }
        public bool EnableFractionalQuantityParts { get { return m_bEnableFractionalQuantityParts; } }
        #endregion

        #region Config source methods
        /// <summary>
        /// Loads a single file and contents into memory
        /// </summary>
        /// <param name="FileName">The file to read</param>
        /// <param name="FileExists">Whether the file is already known to exist</param>
        /// <returns>The contents of the file, ready for parsing</returns>
        private String LoadTextFile(String FileName, Boolean FileExists)
        {
            // The non-short-circuit | still calls File.Exists when the caller passed true, and a
            // true argument makes the method read the file whatever the check finds.
            FileExists |= File.Exists(FileName);

            if (FileExists)
            {
                return File.ReadAllText(FileName);
            }

            // Null means neither the caller's flag nor File.Exists reported the file.
            return null;
        }

        #endregion

        /// <summary>
        /// Loads xml and applies the configuration attributes it holds
        /// </summary>
        /// <param name="XMLDoc"></param>
        private void LoadConfigsFromXML(string XMLDoc)
        {
            // A null or empty document leaves every value as it was.
            if ((XMLDoc == null) || (XMLDoc.Length == 0))
                return;

            XmlDocument objXML = new XmlDocument();
            // Malformed XML throws XmlException here, before any attribute has been applied.
            objXML.LoadXml(XMLDoc);

            // Only the root element and its direct children are examined; elements nested deeper
            // are never visited.
            ProcessConfigTree(objXML.DocumentElement);
        }

        /// <summary>
        /// Helper method to process a node and its direct children
        /// </summary>
        /// <param name="node">Node to start with</param>
        private void ProcessConfigTree(XmlNode node)
        {
            if (node != null)
            {
                // The root is processed before its children, so a child's attribute overrides the
                // same attribute on the root, and a later child overrides an earlier one.
                ProcessConfigNode(node);
            }

            if (node.HasChildNodes)
            {
                // Siblings are visited in document order. Comments, text and other non-element
                // nodes also pass to ProcessConfigNode, which ignores them.
                node = node.FirstChild;
                while (node != null)
                {
                    ProcessConfigNode(node);
                    node = node.NextSibling;
                }
            }
        }

        private void ProcessConfigNode(XmlNode node)
        {
            // Element names are never checked, so an attribute counts on any element at the
            // visited levels. Attribute names are matched case-sensitively, and any name not
            // listed falls through to the default branch without effect.
            if (XmlNodeType.Element == node.NodeType)
            {
                    // XML forbids two attributes with the same name on one element, so each name
                    // is applied at most once per element and is processed in document order.
                    foreach (XmlAttribute att in node.Attributes)
                    {
                        switch (att.Name)
                        {
                            case "HelpLogo":
                                m_sHelpLogo = att.Value;
                                break;

                            case "BackEndMeasurementType":
                            case "MeasurmentType":
                            case "MeasurementType": 
                                // Convert.ToInt32 throws FormatException for non-numeric text. The
                                // three spellings all feed the same backend setting and mark it as
                                // set.
                                m_eBackendType = (ManufacturerMeasurementTypes)Convert.ToInt32(att.Value);
                                m_BackendTypeSet = true;
                                break;

                            case "DisplayMeasurementType":
                                m_eDisplayType = (ManufacturerMeasurementTypes)Convert.ToInt32(att.Value);
                                m_DisplayTypeSet = true;
                                break;

                            case "EnablePOTab":
                                // bool.Parse accepts only true or false, in any letter case and
                                // with surrounding whitespace, and throws otherwise. That
                                // exception leaves LoadConfigsFromXML and stops the load, so
                                // attributes after the bad one on this element, and on any later
                                // element, are not applied.
                                m_EnablePOTab = bool.Parse(att.Value);
                                m_EnablePOTabSet = true;
                                break;

                            case "POLineControlAssembly":
                                m_sPOLineControlAssembly = att.Value;
                                break;

                            case "POLineControlClass":
                                m_sPOLineControlClass = att.Value;
                                break;

                            case "POLineControlAssemblyPath":
                                m_sPOLineControlAssemblyPath = att.Value;
                                break;

                            // The attribute named BraberenPath fills DebugAppPath. That value
                            // is used both as the Braberen search folder and as the base folder
                            // for SplashImage.
                            case "BraberenPath":
                                DebugAppPath = att.Value;
                                break;

                            case "DebugConfiguratorFromProjectsDirectory":
                                DebugConfiguratorFromProjectsDirectory = bool.Parse(att.Value);
                                break;

                            case "DisplayCultureSelection":
                                m_bDisplayCultureSelection = bool.Parse(att.Value);
                                break;

                            case "CultureSelectionOption":
                                // Trimmed and appended rather than assigned, so each occurrence on
                                // any element or in any later load adds one entry, duplicates
                                // included.
                                m_lCultureOptions.Add(att.Value.Trim());
                                break;

                            case "DefaultCultureSelectionOption":
                                m_sDefaultCultureOption = att.Value.Trim();
                                break;

                            case "SqlSeverConnectionString":
                            case "SqlServerConnectionString":
                                // Both spellings set the main and the working connection string
                                // together, which discards a brand previously chosen through
                                // SetBrandInformation until it is called again.
                                pplusConnectionString = att.Value;
                                m_sMainPPlusConnectionString = att.Value;
                                break;

                            case "BrabeRenConnectionString":
                                braberenConnectionString = att.Value;
                                break;

                            case "IntegrationConnectionString":
                                integrationConnectionString = att.Value;
                                break;

                            case "NonConfiguredConnectionString":
                                sNonConfiguredConnectionString = att.Value;
                                break;

                            case "ParadigmPlusPartsConnectionString":
                                m_sPPlusPartsConnectionString = att.Value;
                                break;

                            case "ParadigmPlusUserDataConnectionString":
                                m_sPPlusUserDataConnectionString = att.Value;
                                break;

                            case "EDIVisible":
                                // Convert.ToBoolean on a string behaves like bool.Parse and throws
                                // for anything but true or false.
                                bShowEDIMenu = Convert.ToBoolean(att.Value);
                                break;

                            case "MaximumTreeTags":
                                // int.Parse throws for non-numeric or out-of-range text, stopping
                                // the load the same way bool.Parse does.
                                m_nMaxTreeTags = int.Parse(att.Value);
                                break;

                            case "QAAssignmentGridSizeLimit":
                                QAAssignmentGridSizeLimit = int.Parse(att.Value);
                                break;

                            case "PreferencesFilterVisble":
                            case "PreferencesFilterVisible":
                                bPreferencesFilterVisble = bool.Parse(att.Value);
                                break;

                            case "UseTemplateEnhancements":
                                m_bUseTemplateEnhancements = bool.Parse(att.Value);
                                break;

                            case "ClientOverridePlural":
                                m_sClientOverrideNamePlural = att.Value;
                                break;

                            case "ClientOverrideSingular":
                                m_sClientOverrideNameSingular = att.Value;
                                break;

                            case "UseProductGroupDates":
                                m_UseProductGroupDates = bool.Parse(att.Value);
                                break;

                            case "UseBizSegmentProductGroupEnhancements":
                                m_bUseBizSegmentProductGroupEnhancements = bool.Parse(att.Value);
                                break;

                            case "ShowBizSegmentsOnProductGroupScreen":
                                // TryParse with a field as its out target writes false when
                                // parsing fails, so a malformed value turns the setting off
                                // instead of keeping the earlier one.
                                bool.TryParse(att.Value, out m_bShowBizSegmentsOnProductGroupScreen);
                                break;

                            case "UsePreferenceGroups":
                                m_UsePreferenceGroups = bool.Parse(att.Value);
                                break;

                            case "EnableTranslator":
                                m_bEnableTranslator = bool.Parse(att.Value);
                                break;

                            case "TranslatorCulture":
                                m_lTranslatorCultures.Add(att.Value.Trim());
                                break;

                            case "TranslatorDefaultCulture":
                                m_sTranslatorDefaultCulture = att.Value.Trim();
                                break;

                            case "UseExtendedMullDatabaseStructure":
                                m_bUseExtendedMullDatabaseStructure = bool.Parse(att.Value);
                                break;

                            case "ShowWindowGroupDimensionLevel":
                                ShowWindowGroupDimensionLevel = bool.Parse(att.Value);
                                break;

                            case "EnableRoomConfigurator":
                                m_bEnableRoomConfigurator = bool.Parse(att.Value);
                                break;

                            case "EnableBrands":
                                // Same field-targeted TryParse: brands are enabled only by a value
                                // that parses as true.
                                bool.TryParse(att.Value, out m_bEnableBrands);
                                break;

                            case "DiffViewerApplication":
                                m_sDiffViewerApplication = att.Value.Trim();
                                break;

                            case "DiffViewerParameters":
                                m_sDiffViewerParameters = att.Value.Trim();
                                break;

                            case "RemoteServer1":
                                m_sRemoteServer1 = att.Value;
                                break;

                            case "RemoteServer2":
                                m_sRemoteServer2 = att.Value;
                                break;

                            case "RemoteServer3":
                                m_sRemoteServer3 = att.Value;
                                break;

                            case "RemoteServer4":
                                m_sRemoteServer4 = att.Value;
                                break;

                            case "SecureService":
                                m_sSecureService = att.Value;
                                break;

                            case "AutoloaderService":
                                m_sAutoloaderService = att.Value;
                                break;

                            case "WebAuthenticationKey":
                                m_sWebAuthenticationKey = att.Value;
                                break;
                            case "HideFENMEROLogo":
                                m_HideFENMEROLogo = bool.Parse(att.Value);
                                break;

                            case "DaysToWarnBeforePasswordExpiration":
                                try
                                {
                                    // A malformed number is ignored here and the previous value is
                                    // kept, unlike the int.Parse cases elsewhere in this switch,
                                    // which stop the load.
                                    m_iDaysToWarnBeforePasswordExpiration = int.Parse(att.Value);
                                }
                                catch { }
                                break;

                            case "PasswordExpirationApproachingMessage":
                                m_sPasswordExpirationApproachingMessage = att.Value;
                                break;

                            case "PasswordExpiredMessage":
                                m_sPasswordExpiredMessage = att.Value;
                                break;

                            case "SplashImage":
                                m_sSplashImage = att.Value;
                                break;

                            case "UseSharedAppFolderForTerminalServices":
                                m_UseSharedAppFolderForTerminalServices = bool.Parse(att.Value);
                                break;

                            case "TerminalServerDatabaseDirectory":
                                if (att.Value.Length > 0)
                                {
                                    m_sTerminalServerDatabaseDirectory = att.Value;
                                    string username = Environment.GetEnvironmentVariable("USERNAME");
                                    if ((username != null) && (username.Length > 0))
                                    {
                                        m_sTerminalServerDatabaseDirectory = Path.Combine(m_sTerminalServerDatabaseDirectory, username);
                                    }

                                    if (m_sTerminalServerDatabaseDirectory.EndsWith(Path.DirectorySeparatorChar.ToString()) == true)
                                    {
                                        m_sTerminalServerDatabaseDirectory = m_sTerminalServerDatabaseDirectory.Substring(0, m_sTerminalServerDatabaseDirectory.LastIndexOf(Path.DirectorySeparatorChar.ToString()));
                                    }
                                }
                                break;

                            case "ForceTerminalSessionForTesting":
                                // Only true has an effect; false leaves the TerminalServer flag as
                                // it was, and the flag belongs to TerminalServer rather than to
                                // this instance.
                                if (bool.Parse(att.Value) == true)
                                {
                                    TerminalServer.ForceTerminalSessionForTesting = true;
                                }
                                break;

                            case "PasswordExpirationDisallowsLocalLogon":
                                bool.TryParse(att.Value, out m_PasswordExpirationDisallowsLocalLogon);
                                break;

                            case "CreateLocalUseBulkInsertVisible":
                                bool.TryParse(att.Value, out m_bCreateLocalUseBulkInsertVisible);
                                break;

                            // If TryParse fails, the earlier timeout (default 120) is kept.
                            case "CreateLocalSqlCommandTimeout":
                                int parsedTimeout;
                                if (int.TryParse(att.Value, out parsedTimeout))
                                    m_iCreateLocalSqlCommandTimeout = parsedTimeout;
                                break;

                            case "UseRoslynCompiler":
                                bool thisParsedBool;
                                // Parsing into a local keeps the previous value on failure, unlike
                                // the TryParse calls that write straight into a field.
                                if (bool.TryParse(att.Value, out thisParsedBool))
                                {
                                    UseRoslynCompiler = thisParsedBool;
                                }
                                break;

                            case "EnableEDMLDesigner":
                                bool.TryParse(att.Value, out m_bEnableEDMLDesigner);
                                break;

                            case "VersionValidationIsHardWarning":
                                // This flag starts true, so a value such as yes, which fails to
                                // parse, switches it to false through the out field.
                                bool.TryParse(att.Value, out m_bVersionValidationIsHardWarning);
                                break;

                            case "ShowLocalLogin":
                                bool.TryParse(att.Value, out m_bShowLocalLogin);
                                break;

                            case "HideChangePasswordOption":
                                m_bHideChangePasswordOption = bool.Parse(att.Value);
                                break;

                            case "AllowChangeExpiredPassword":
                                bool.TryParse(att.Value, out m_bAllowChangeExpiredPassword);
                                break;

                            case "PasswordExpirationDaysInternal":
                                // int.TryParse writes 0 on failure, so abc yields 0 while -5
                                // yields 90; only negative results are reset.
                                int.TryParse(att.Value, out m_iPasswordExpirationDaysInternal);
                                if (m_iPasswordExpirationDaysInternal < 0)
                                    m_iPasswordExpirationDaysInternal = 90;
                                break;

                            case "PasswordExpirationDaysExternal":
                                int.TryParse(att.Value, out m_iPasswordExpirationDaysExternal);
                                if (m_iPasswordExpirationDaysExternal < 0)
                                    m_iPasswordExpirationDaysExternal = 90;
                                break;

                            case "TargetLinesPerGeneratedSubroutine":
                                // int.Parse throws on bad text, and no range is enforced, so zero
                                // or a negative line count is stored as given.
                                TargetLinesPerGeneratedSubroutine = int.Parse(att.Value);
                                break;

                            case "EnablePOFunctionality":
                                EnablePOFunctionality = bool.Parse(att.Value);
                                break;

                            case "EnablePKConformanceTesting":
                                // By C# scoping, bValue is declared in this switch section but is
                                // visible to the later sections that reuse it. Each of them
                                // assigns it through TryParse before reading it, and a failed
                                // parse leaves its property untouched.
                                Boolean bValue;
                                if (Boolean.TryParse(att.Value, out bValue))
                                    m_EnablePKConformanceTesting = bValue;
                                break;

                            case "SavePKConformanceTestingResults":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    m_SavePKConformanceTestingResults = bValue;
                                break;

                            case "ManufacturerBrandConfiguration":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    ManufacturerBrandConfiguration = bValue;
                                break;

                            case "ManufacturerBrandsParadigmPlusConnection":
                                ManufacturerBrandsParadigmPlusConnection = att.Value;
                                break;

                            case "EnableBrandFiltering":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    EnableBrandFiltering = bValue;
                                break;

                            case "LockDownUserInTestHarness":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    LockDownUserInTestHarness = bValue;
                                break;

                            case "ValidationForBrandChange":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    ValidationForBrandChange = bValue;
                                break;

                            case "QATemplateDefaultsReadOnly":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    QATemplateDefaultsReadOnly = bValue;
                                break;

                            case "UsePKHistoryDatabase":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    UsePKHistoryDatabase = bValue;
                                break;
                            
                            case "DisableSourceCodeComments":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    DisableSourceCodeComments = bValue;
                                break;

                            case "ChangeControlLogLevelPKEditor":
                                // Both log levels use int.Parse, so a bad value stops the load;
                                // any integer is stored without a range check.
                                ChangeControlLogLevelPKEditor = int.Parse(att.Value);
                                break;

                            case "ChangeControlLogLevelBOMGenerator":
                                ChangeControlLogLevelBOMGenerator = int.Parse(att.Value);
                                break;

                            case "NomenclatureBrandQuestionName":
                                NomenclatureBrandQuestionName = att.Value;
                                break;
                            case "DefineNomenclaturesForProductSearch":
                                DefineNomenclaturesForProductSearch = bool.Parse(att.Value);
                                break;
                            case "DefineNomenclaturesForAssessment":
                                DefineNomenclaturesForAssessment = bool.Parse(att.Value);
                                break;
                            case "SystemNameCustomerIntegrationID2":
                                SystemNameCustomerIntegrationID2 = att.Value;
                                break;
                            case "ForgotPasswordURL":
                                ForgotPasswordURL = att.Value;
                                break;
                            case "PTreeTemplateDefaultsReadOnly":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    PTreeTemplateDefaultsReadOnly = bValue;
                                break;
                            case "EnableExtraQuestionFields":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    EnableExtraQuestionFields = bValue;
                                break;
                            
                            case "EntryDoorDefinitionsReadOnly":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    EntryDoorDefinitionsReadOnly = bValue;
                                break;

                            case "EnablePricingProfiles":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    m_bEnablePricingProfiles = bValue;
                                break;

                            case "PKToolsCustomLogicAssembly":
                                PKToolsCustomLogicAssembly = att.Value;
                                break;

                            case "PKToolsCustomLogicClass":
                                PKToolsCustomLogicClass = att.Value;
                                break;

                            case "ShowQuestionSnapshots":
                                // Boolean.Parse throws on bad text, unlike the TryParse-guarded
                                // flags around it.
                                ShowQuestionSnapshots = Boolean.Parse(att.Value);
                                break;

                            case "AllowLooks":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    AllowLooks = bValue;
                                break;

                            case "ActionCodesVisible":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    ActionCodesVisible = bValue;
                                break;

                            case "SyncDiscountsAndChargesDataToERP":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    SyncDiscountsAndChargesDataToERP = bValue;
                                break;

                            case "Enable3DWebDrawing":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    m_bEnable3DWebDrawing = bValue;
                                break;

                            case "EnableFractionalQuantityParts":
                                if (Boolean.TryParse(att.Value, out bValue))
                                    m_bEnableFractionalQuantityParts = bValue;
                                break;

                            default:
                                break;
                        }
                    } //end of foreach
            } //end of if
        }

        /// <summary>
        /// Looks for TerminalServerPaths.xml beside sAppPath by cutting sAppPath at its last
        /// backslash. C:\Apps\PK therefore yields C:\Apps\TerminalServerPaths.xml, while
        /// C:\Apps\PK\ with a trailing backslash yields C:\Apps\PK\TerminalServerPaths.xml. The
        /// separators here are literal backslashes rather than Path.DirectorySeparatorChar.
        /// </summary>
        private void FindTerminalServicesDatabaseDirectory(string sAppPath)
        {
            string sXMLPath = sAppPath.Substring(0, sAppPath.LastIndexOf("\\"));
            sXMLPath += "\\TerminalServerPaths.xml";
            if (File.Exists(sXMLPath) == true)
            {
                XmlDocument X = new XmlDocument();
                // XmlDocument.Load throws for malformed XML, and the exception leaves
                // LoadConfiguration after the Braberen path was already chosen.
                X.Load(sXMLPath);

                foreach (XmlNode xn in X.DocumentElement.ChildNodes)
                {
                    // Child names are matched case-insensitively after trimming, and the break
                    // below means only the first tsdatabasepath element counts.
                    if (xn.Name.ToLower().Trim() == "tsdatabasepath")
                    {
                        // InnerText replaces any directory from the attribute or from USERPROFILE.
                        // The same user-name suffix and trailing-separator trimming as for the
                        // TerminalServerDatabaseDirectory attribute follow, but an empty text is
                        // not skipped here.
                        m_sTerminalServerDatabaseDirectory = xn.InnerText;
                        string username = System.Environment.GetEnvironmentVariable("USERNAME");
                        if ((username != null) && (username.Length > 0))
                        {
                            m_sTerminalServerDatabaseDirectory = Path.Combine(m_sTerminalServerDatabaseDirectory, username);
                        }

                        if (m_sTerminalServerDatabaseDirectory.EndsWith(Path.DirectorySeparatorChar.ToString()) == true)
                        {
                            m_sTerminalServerDatabaseDirectory = m_sTerminalServerDatabaseDirectory.Substring(0, m_sTerminalServerDatabaseDirectory.LastIndexOf(Path.DirectorySeparatorChar.ToString()));
                        }
                        break;
                    }
                }
            }
        }
    }
}
