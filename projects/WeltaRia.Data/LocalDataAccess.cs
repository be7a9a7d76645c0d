using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using System.Data.OleDb;
using System.IO;
using ZALDETIA.StockUnitDataAccess;
using TormeVex;
using TormeVex.CentralizedProductFiltering;
using TormeVex.ProductGroups;
using ZALDETIA.LocalDataAccess;
using WeltaRia;
using WeltaRia.Data;
using WeltaRia.Data.Cache;
using TormeVex.Brands;
using TormeVex.Security;
using RaptorDB;
using System.Data.Common;
using CommonLibrary = TormeVex;
using Expr = System.Linq.Expressions;
using User = ZALDETIA.User;


namespace WeltaRia.Data
{
    /// <summary>
    /// This class implements the IAppDataAccess interface, allowing both object model and script-based PK access to
    /// data needed for the configurator.
    /// </summary>
    public partial class LocalDataAccess : IAppDataAccess, IDataAccess, ICloneable, IDisposable
    {
        private Dictionary<int, List<List<string>>> m_QuestionFilteringLookupTable;

        #region Private Vars
        private ZALDETIACache oCache;
        private ZALDETIACache oParametricCache;
        private DateTime dtEffectiveDate;

        private const string m_cTracePrefix = "LDA - ";

        private System.Data.IDbConnection pplusConn;
        private bool debugmode;

        private string sSecurityXML;

        private string sAppPath;
        private PKDataMethods ePKDataMethod;

        private string sDesignPointConnectionString;

        private Hashtable m_ahPropertyBag;
        private Dictionary<int, IAppDataAccess> m_dicBrandToDA;
        private List<BrandDataAccessInitialization> m_oBrandInitList;

        private string m_sDatabasePath = string.Empty;
        private string sBasePath = "";
        private string privatepath = "";
        private byte[] m_btPKDatKey = System.Text.Encoding.UTF8.GetBytes("PK_DAT_KEY_PLACEHOLDER");
        private List<int> m_oReferencedBrandIDs;
        private bool m_bNewDimPricingTable;
        private TormeVex.WebConfiguratorContext m_eWebContext = CommonLibrary.WebConfiguratorContext.Unknown;
        private bool? m_bIsNomenclatureBrand = null;
        private string m_sDBPassword;

        private CommonLibrary.Quotation.clsQuotation m_oQuote;
        private ParadigmPerformanceList ppl;
        private ConfigNameValue cnvList;
        private CommonLibrary.Preferences.clsPreferencesList preferences;
        private DiscountInfoList m_oAvailableDiscounts;
        private PromotionList m_oAvailablePromotions;
        private AppliedPromotionList m_oAppliedPromotions;
        private WarrantyList m_oWarrantiesAvailable;
        private List<DeferredConversionData> m_lDeferredConversionData;
        private DimensionGroup m_oCachedWindowDimensionGroup;
        private WrappingQAGroup m_oCachedWrappingQAGroup;
        private GrilleQuestionGroup m_oCachedGrilleGroup;
        private DBSchemaVersions m_eCurrentSchemaVersion;
        private PKDataCache m_oPKDataCache;
        private Translator m_oTranslator;
        private bool m_bEnableTranslator;
        private BrandList m_lBrands;
        private int m_iCurrentBrandID;

        #endregion

        private TormeVex.ProductGroups.clsProductGroupsHelper m_oProductGroupHelper;

        #region Product Group Members
        private Hashtable m_ProductGroups;
        private bool? m_UsedProductGroupDatesForProductGroupLoading;
        private IDictionary<string, clsProductGroup> m_ProductGroupsByName;
        private LinkedObjectsForProductGroupsFlags m_UsedProductGroupObjectFilterTypes;
        #endregion

        #region Collection Cache Members
        private ZALDETIACacheGeneric<string, AWindow> m_TemplatedWindowCache;
        private ZALDETIACacheGeneric<string, LimitationValueList> m_LimValCache;
        private ZALDETIACacheGeneric<string, CallWidthToCallHeightList> m_CallSizeCache;
        private ZALDETIACacheGeneric<string, CallWidthToCallHeightList> m_WindowsetCallSizeCache;
        private ZALDETIACacheGeneric<string, DimensionAnswerTargetValueList> m_ExtraCallSizeCache;
        private ZALDETIACacheGeneric<string, DrawingOffsetList> m_OffsetCache;
        private ZALDETIACacheGeneric<int, Mull> m_VMullCache;
        private ZALDETIACacheGeneric<int, Mull> m_HMullCache;
        private ZALDETIACacheGeneric<int, QuestionGroupList> m_WrapQACache;
        private ZALDETIACacheGeneric<NFRCQuestionSet, System.Tuple<CommonLibrary.NFRCCacheResults, List<CommonLibrary.NFRCAnswerValues>>> NFRC_Cache;
        private ZALDETIACacheGeneric<int, AWindowset> m_WindowSetCache;
        #endregion

        #region NFRC Cache Members
        private Dictionary<NFRCWindow, Dictionary<int, NFRCValue2>> _NFRCValueLookupCache;
        private Dictionary<NFRCWindow, List<NFRCGroup2>> _NFRCGroupCache;
        private NFRCRatingsDynamicTableColumnMappings m_oNFRCRatingsDynamicTableColumnList;
        private bool? m_bUseNfrcDiskCache;
        #endregion

        #region Nomenclature Cache Members
        private NomenclatureVersionList m_oEffectiveNomenclatureVersions;
        private Dictionary<int, List<string>> m_oWindowSetToNomenclatures;
        private NomenclatureMappingRuleList m_oCachedMappingRules;
        private int m_iCachedMappingRuleVersionID;
        private Dictionary<QAPair, NomenclatureMappingRuleList> m_oCachedMappingRulesPerAnswer;
        private CommonLibrary.NameValue.NameID m_oCachedNomenclatureVersionID;
        #endregion

        #region Miscellaneous Cache Members
        private Dictionary<int, bool> m_oPKClientGroupingCache;
        private Dictionary<string, List<GpsWindowSetMapping>> m_oGpsBackendNameToMappingCache;
        private Dictionary<int, Template> m_oSeriesFamilyCache;
        private Dictionary<string, string> m_oConfiguratorSettingsCache;
        private Dictionary<int, List<RetailProductCategoryMapping>> m_oRetailProductCategoryCache;
        private Dictionary<string, EntryDoorGlassDefinition> m_dicEntryDoorGlassDefinitions = new Dictionary<string, EntryDoorGlassDefinition>();
        private Dictionary<string, Dictionary<Guid, List<EntryDoorGlassDefinition>>> m_dicMainGlassAnswersToEntryDoorGlassDefinitions = new Dictionary<string, Dictionary<Guid, List<EntryDoorGlassDefinition>>>();
        #endregion

        #region Public Var
        private int m_iPKVersion;
        private bool? m_IsPKVendorDB = null;
        private string m_sBrabeRenDB;
        private FENMEROObjectCache m_oCache = null;
        private DataAccessCacheTimeToLiveSettings m_oCacheSettings = null;

        #endregion

        #region Threading
        //<summary>
        // A private constant string for the Mutex to make it more easily readable
        //</summary>
        private const string NFRC_VALUES_MUTEX = "Global\\NFRC_VALUES";

        /// <summary>
        /// The "Global\" prefix puts the named mutex in the machine-wide namespace, so processes in
        /// every Windows session share it.
        /// </summary>
        private const string NFRC_GROUPS_MUTEX = "Global\\NFRC_GROUPS";

        //<summary>
        // The object we lock on to provide our threading.
        //</summary>
        private object m_oLocker;
        #endregion
        private string m_sAppPath;
        private string m_sAppMDBPath;
        private string m_sPKPath;
        private string m_sPKMDBPath;

        private string m_sPPConnectionString;

        private string m_sConfiguratorPath;

        private string m_sAppImagesPath;

        private string m_sConfiguratorImagesPath;

        private string m_sConfiguratorImagesRelativePath;
        public string ConfiguratorImagesRelativePath
        {
            get { return this.m_sConfiguratorImagesRelativePath; }
            set { this.m_sConfiguratorImagesRelativePath = value; }
        }

        private Guid m_gClientID;
        private string m_sBizSegmentCode;

        // Engine object library containing the datalayers for the individual engines
        private AVSALibrary libraryobject = null;

        /// <summary>
        /// Provides access to the data referenced by the ObjectModelLibrary
        /// </summary>
        public IStockUnitDataAccess StockUnitDataAccess
        {
            get;
            private set;
        }

        /// <summary>
        /// The XML which encapsulates all security rules on the local machine
        /// </summary>
        public string UserSecurityXML
        {
            get { return sSecurityXML; }
        }

        private ClientInfo oClientInfo;

        /// <summary>
        /// Contains the name/value pairs read from the ZALDETIAConfigNameValue table of the web configurator database
        /// </summary>
        public ConfigNameValue ConfigNameValues
        {
            get
            { return cnvList; }
        }

        /// <summary>
        /// Provides access to configuration settings which are loaded from ParadigmPlusConfig.xml.  If this file doesn't
        /// exist in the application path, default settings will be applied.
        /// </summary>
        public ParadigmPlusAppConfig ParadigmPlusAppConfig
        {
            get { return m_oAppConfig; }
        }

        /// <summary>
        /// Provides access to the loaded ParadigmPerformanceList
        /// </summary>
        public ParadigmPerformanceList ParadigmPerformanceList
        {
            get { return ppl; }
        }

        /// <summary>
        /// Provides access to the version of PK being used
        /// The version is updated from the database when the PK is first loaded.
        /// </summary>
        public int PKVersion
        {
            get { return m_iPKVersion; }
        }

        /// <summary>
        /// Provides access to the effective / tooling date being used for PK customization
        /// </summary>
        public DateTime EffectiveDate
        {
            get
            { return dtEffectiveDate; }
        }

        /// <summary>
        /// Refers to the path of the database
        /// </summary>
        private string DatabasePath
        {
            get { return m_sDatabasePath; }
            set { m_sDatabasePath = value; }
        }

        private DateTime m_dtMarkupDate;

        /// <summary>
        /// Date to be used for determining proper markups
        /// </summary>
        public DateTime PricingDate
        {
            get
            { return m_dtMarkupDate; }
        }

        /// <summary>
        /// This method is provided for compatibility purposes.  PricingDate is preferred instead.
        /// </summary>
        public DateTime MarkupDate
        {
            get { return m_dtMarkupDate; }
        }

        // Sets the type of user regarding units (English / Metric)
        private ManufacturerMeasurementTypes m_eUserType;

        /// <summary>
        /// Used to specify if the user is configuring in English or Metric units.
        /// </summary>
        public ManufacturerMeasurementTypes UserMeasurementType
        {
            get { return m_eUserType; }
        }

        private ManufacturerMeasurementTypes m_eBackendType;

        /// <summary>
        /// Indicates whether the backend database application is configured for English or Metric measurement systems.
        /// </summary>
        public ManufacturerMeasurementTypes BackendMeasurementType
        {
            get { return m_eBackendType; }
        }

        private string m_sPKCustomSetupChargeName;

        /// <summary>
        /// Gets the Custom Setup charge name overrides for the PK Database.
        /// </summary>
        public string PKCustomSetupChargeName
        {
            get { return m_sPKCustomSetupChargeName; }
        }

        // Sets the type of user regarding units (English / Metric)
        private ManufacturerMeasurementTypes UserType;

        /// <summary>
        /// Uses either an MDB file or MS SQL Server to store the PK Source data.
        /// </summary>
        private DataProviderType m_ProviderType;

        private bool m_bInSunRoomConfigurator = false;
        public bool InSunRoomConfigurator
        {
            get { return m_bInSunRoomConfigurator; }
            // The value is also pushed to the engine library when one exists, so the two flags
            // stay in step.
            set
            {
                m_bInSunRoomConfigurator = value;
                if (libraryobject != null)
                    libraryobject.InSunRoomConfigurator = value;
            }
        }

        private PricingVersions m_ePricingVersion;

        /// <summary>
        /// Gets whether this DataAccess object pulls markups from the backend or uses quote markup.
        /// </summary>
        public bool IsPKVendorDatabase
        {
            get
            {
                // Nothing in this class resets m_IsPKVendorDB, so the first read fixes the answer
                // for the life of the object.
                if (!this.m_IsPKVendorDB.HasValue)
                {
                    if (this.m_eCurrentSchemaVersion < DBSchemaVersions.Version_37_0)
                    {
                        this.m_IsPKVendorDB = false;
                    }
                    else
                    {
                        string sql = "select [Value] from TemplateSettings where [Name] = 'Published'";
                        // Queried only once per instance; the result is cached in m_IsPKVendorDB.
                        // Schemas older than 37.0 are never vendor databases and skip the query.
                        // Only a stored value of exactly "1" counts as published; a missing row or
                        // any other value gives false.
                        using (DbCommand cmd = DBFactory.GetCommand(this.m_ProviderType, sql, this.pplusConn))
                        {
                            object oRes = cmd.ExecuteScalar();
                            if ((oRes != null) && (oRes.ToString() == "1"))
                                this.m_IsPKVendorDB = true;
                            else
                                this.m_IsPKVendorDB = false;
                        }
                    }
                }
                return this.m_IsPKVendorDB.Value; ;
            }
        }

        /// <summary>
        /// Gets whether or not the current brand has been configured to use nomenclature
        /// </summary>
        public bool IsNomenclatureBrand
        {
            get
            {
                if (!m_bIsNomenclatureBrand.HasValue)
                {
                    // Computed on first read and then cached for this instance. A later brand
                    // switch does not recompute it here.
                    m_bIsNomenclatureBrand = DataAccessStatic.IsNomenclatureBrand(this.ParadigmPlusAppConfig, this.CurrentBrandID);
                }
                return m_bIsNomenclatureBrand.Value;
            }
        }


        /// <summary>
        /// Gets whether the current data access object is working in debug mode
        /// </summary>
        public bool DebugMode
        {
            get
            {
                lock (m_oLocker)
                {
                    return debugmode;
                }
            }
            set
            {
                lock (m_oLocker)
                {
                    debugmode = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the path modifier for loading the operating database.  This should be used if the application's "Work Path"
        /// position is different than the Application's Current Directory.  The OperatingPath will be prepended to any existing database
        /// when it loads the database at runtime.
        /// </summary>
        public string OperatingPath
        {
            get { lock (m_oLocker) { return sAppPath; } }
            set { lock (m_oLocker) { sAppPath = value; } }
        }

        /// <summary>
        /// Provides access to the current ClientID
        /// </summary>
        public Guid CurrentClientID
        {
            // This dereferences oClientInfo, so it throws when Initialize was given no client
            // info. SourceClient returns null in that case instead.
            get { return oClientInfo.ClientID; }
        }

        /// <summary>
        /// Provides access to the current client info object
        /// </summary>
        public ClientInfo SourceClient
        {
            get { return oClientInfo; }
        }

        /// <summary>
        /// Provides access to the product groups available to the current client
        /// </summary>
        public Hashtable ProductGroups
        {
            get
            {
                EnsureProductGroupsLoaded();
                return m_ProductGroups;
            }
        }

        private void EnsureProductGroupsLoaded()
        {
            // Product group dates are used only when the app config enables them and client info
            // is present, because the loader needs the client ID.
            bool useProductGroupDates = (m_oAppConfig != null) && m_oAppConfig.UseProductGroupDates && (oClientInfo != null);
            // The collections are rebuilt only on the first call, or when the use-dates setting
            // has changed since the last load. Repeated reads with an unchanged setting reuse the
            // loaded groups.
            bool reload = !m_UsedProductGroupDatesForProductGroupLoading.HasValue
                || (useProductGroupDates != m_UsedProductGroupDatesForProductGroupLoading.Value);
            if (reload)
            {
                if (useProductGroupDates)
                {
                    m_ProductGroups = m_oProductGroupHelper.GetAllProductGroups(pplusConn, oClientInfo.ClientID, true, out m_ProductGroupsByName, out m_UsedProductGroupObjectFilterTypes, false, m_eCurrentSchemaVersion);
                }
                else
                {
                    // With dates off, empty collections are used rather than null, so callers of
                    // ProductGroups and ProductGroupsByName can enumerate without a null check.
                    m_ProductGroups = new Hashtable();
                    m_ProductGroupsByName = new Dictionary<string, clsProductGroup>();
                    m_UsedProductGroupObjectFilterTypes = default(LinkedObjectsForProductGroupsFlags);
                }
                m_UsedProductGroupDatesForProductGroupLoading = useProductGroupDates;
            }
        }

        private CentralizedProductFilterRuleSet CentralizedProductFilterRules
        {
            get;
            set;
        }

        /// <summary>
        /// Returns the version number of the centralized product filter rules, or 0 when no rules are loaded.
        /// </summary>
        public int GetCentralizedProductFilterRuleVersion()
        {
            // An empty rule set is treated the same as no rule set and reports version 0.
            if ((CentralizedProductFilterRules != null) && (CentralizedProductFilterRules.Count != 0))
            {
                return CentralizedProductFilterRules.VersionNumber;
            }
            return 0;
        }

        /// <summary>
        /// Provides access to the product groups available to the current client, keyed by name
        /// </summary>
        public IDictionary<string, clsProductGroup> ProductGroupsByName
        {
            get
            {
                EnsureProductGroupsLoaded();
                return m_ProductGroupsByName;
            }
        }

        /// <summary>
        /// Gets the object filter types used by the loaded product groups
        /// </summary>
        public LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes
        {
            get
            {
                EnsureProductGroupsLoaded();
                return m_UsedProductGroupObjectFilterTypes;
            }
        }

        private string NomenclatureVersion
        {
            get;
            set;
        }

        private bool DoesBrandUseNomenclatureValue
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the reporting culture to be used with queries.
        /// </summary>
        public System.Globalization.CultureInfo ReportsCulture
        {
            get;
            set;
        }

        private WeltaRia.ParadigmPlusAppConfig m_oAppConfig;

        /// <summary>
        /// Provides access to a list of promotions which have been applied to this quote
        /// </summary>
        public AppliedPromotionList AppliedPromotions
        {
            get { return m_oAppliedPromotions; }
        }

        /// <summary>
        /// Returns the buffer size for the SQLite connection, in MB.  By default, this is 2 MB.
        /// </summary>
        public int SQLiteBufferSize { get; set; }

        /// <summary>
        /// True if this data access object is a cloned object
        /// </summary>
        private bool IsClone { get; set; }

        /// <summary>
        /// Provides a value which indicates whether or not the data access object is open from the web configurator.
        /// </summary>
        public TormeVex.WebConfiguratorContext WebContext
        {
            get { return m_eWebContext; }
        }
        /// <summary>
        /// This routine performs the initialization of the data access module.  There are a number of different ways in which this
        /// can be called.
        /// </summary>
        /// <param name="DataBasePath">Direct path to the database, relative to the current working directory</param>
        /// <param name="BrabeRenDB">Direct path to the BrabeRen data access file</param>
        /// <param name="SecurityXML">XML containing security rules</param>
        public void Initialize(string DataBasePath
            , CommonLibrary.Preferences.clsPreferencesList preferences
            , string BrabeRenDB, string SecurityXML
            , IASIClassFactory oClassFactory
            , User.clsUser UserObject
            , TormeVex.ClientInfo clientinfo
            , TormeVex.ParadigmPerformanceList paradigmPerformanceList
            , WeltaRia.PKDataMethods PKDataMethod
            , WeltaRia.ParadigmPlusAppConfig AppConfig
            , int PKVersion, Hashtable PropertyBag
            , DateTime EffectiveDate
            , DateTime MarkupDate
            , bool EnableTranslator
            , CommonLibrary.Quotation.clsQuotation Quote
            , CommonLibrary.Brands.BrandList AvailableBrands
            , int CurrentBrandID
            , ManufacturerMeasurementTypes UserType
            , ManufacturerMeasurementTypes BackendType, string PKCustomSetupChargeName
            , IStockUnitDataAccess StockUnitDA
            , DBSchemaVersions? SchemaVersion
            , DiscountInfoList discounts
            , PromotionList promotions
            , AppliedPromotionList appliedPromotions
            , WarrantyList warranties
            , DateTime productGroupDate
            , List<BrandDataAccessInitialization> referenceBrandSetupList
            , string dbPassword
            , CentralizedProductFilterRuleSet centralizedProdFilterRules
            , WebConfiguratorContext webContext
            )
        {
            // Everything below runs under m_oLocker, so the object must come from the constructor,
            // which creates the lock object.
            lock (m_oLocker)
            {
                this.DatabasePath = DataBasePath;
                FileInfo mdbFileInfo = new FileInfo(DataBasePath);
                // The provider is chosen by file extension alone. ".mdb" in any letter case
                // selects MDB, and every other extension is opened as SQLite.
                if (mdbFileInfo.Extension.ToUpper() == ".MDB")
                {
                    this.m_ProviderType = DataProviderType.MDB;
                }
                else
                {
                    this.m_ProviderType = DataProviderType.SQLite;
                }
                this.m_iCurrentBrandID = CurrentBrandID;
                this.m_lBrands = AvailableBrands;
                if (this.m_lBrands == null)
                {
                    this.m_lBrands = new BrandList();
                }
                this.m_oBrandInitList = referenceBrandSetupList;

                string sConnectionString = string.Empty;
                this.m_oAppConfig = AppConfig;
                this.m_oCacheSettings = new DataAccessCacheTimeToLiveSettings(this.m_oAppConfig);
                // This object cache is scoped to the PK version and brand given here.
                this.m_oCache = new FENMEROObjectCache(PKVersion, CurrentBrandID);
                this.CentralizedProductFilterRules = centralizedProdFilterRules;
                m_oProductGroupHelper = new clsProductGroupsHelper(productGroupDate);

                m_eWebContext = webContext;

                DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, m_cTracePrefix, "Initialize");

                this.m_oQuote = Quote;

                this.dtEffectiveDate = EffectiveDate;

                this.ppl = paradigmPerformanceList;

                this.m_iPKVersion = PKVersion;
                this.m_ahPropertyBag = PropertyBag;
                this.m_dtMarkupDate = MarkupDate;

                this.StockUnitDataAccess = StockUnitDA;
                this.ePKDataMethod = PKDataMethod;
                if (this.ePKDataMethod == WeltaRia.PKDataMethods.Unknown)
                {
                    // The access method is worked out from the database only when the caller
                    // passes Unknown.
                    this.ePKDataMethod = DeterminePKVersionAccess();
                }
                this.moClassFactory = oClassFactory;
                this.oClientInfo = clientinfo;
                this.m_oAvailableDiscounts = discounts;
                this.m_oAvailablePromotions = promotions;
                this.m_oAppliedPromotions = appliedPromotions;
                this.m_oWarrantiesAvailable = warranties;

                if (oClientInfo != null)
                {
                    m_gClientID = oClientInfo.ClientID;
                }
                this.preferences = preferences;
                this.sSecurityXML = SecurityXML;


                // The database is verified before a connection is built.
                this.VerifyDataBase(DataBasePath);

                // SQLiteBufferSize is read here, so it must be set before Initialize to take
                // effect. It defaults to 2 MB from the constructor. Without an app config, buffer
                // settings are treated as disabled.
                sConnectionString = DBFactory.GetConnectionString(this.m_ProviderType, DataBasePath, dbPassword, (this.m_oAppConfig != null) && this.m_oAppConfig.SQLiteBufferSettings.Enabled, this.SQLiteBufferSize);

                m_sDBPassword = dbPassword;
                pplusConn = DBFactory.GetConnection(this.m_ProviderType);
                pplusConn.ConnectionString = sConnectionString;
                pplusConn.Open();
                this.m_sPPConnectionString = sConnectionString;

                // DP.mdb is looked for only in the same folder as the main database. When it is
                // absent, the design point connection string stays null.
                string sDimPriceDatabase = System.IO.Path.Combine(mdbFileInfo.Directory.FullName, "DP.mdb");
                this.sDesignPointConnectionString = File.Exists(sDimPriceDatabase)
                    ? "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=<DB_PASSWORD>;Data Source=" + sDimPriceDatabase + ";"
                    : null;

                // If the BrabeRen database exists, prepare that connection
                if ((BrabeRenDB != null) && (BrabeRenDB.Length > 0) && (File.Exists(BrabeRenDB)))
                {
                    this.m_sBrabeRenDB = BrabeRenDB;
                }
                else
                {
                    this.m_sBrabeRenDB = null;
                }

                this.oUser = UserObject;

                this.m_eUserType = UserType;
                this.m_sPKCustomSetupChargeName = PKCustomSetupChargeName;

                if (oUser != null)
                {
                    // ConfigNameValues stays null when no user object is supplied.
                    this.cnvList = new ConfigNameValue(oUser.ConfiguratorSecurityXML);
                }

                #region Establish DBSchemaVersion
                // A clone takes its schema version and backend measurement type from the caller
                // and makes no schema queries. A clone must therefore pass a non-null
                // SchemaVersion, or .Value throws. Business segment, translator and dimension
                // pricing setup are skipped for clones.
                if (this.IsClone)
                {
                    this.m_eCurrentSchemaVersion = SchemaVersion.Value;
                    this.m_eBackendType = BackendType;
                }
                else
                {
                    if (SchemaVersion == null)
                    {
                        this.m_eCurrentSchemaVersion = GetDBSchema(pplusConn);
                    }
                    else
                    {
                        this.m_eCurrentSchemaVersion = SchemaVersion.Value;
                    }

                    // The measurement type is stored in the database only from schema 42.0 on.
                    // Older schemas, or a database with no stored value, use the BackendType
                    // passed in.
                    if (this.m_eCurrentSchemaVersion >= DBSchemaVersions.Version_42_0)
                    {
                        if (!this.GetMeasurementType(out m_eBackendType))
                        {
                            //No measurement type was set in the database.  Fall back to the Web Configurator settings.
                            this.m_eBackendType = BackendType;
                        }
                    }
                    else
                    {
                        this.m_eBackendType = BackendType;
                    }

                    #region Establish Business Segment
                    // A segment of 0 or below yields an empty code. This includes -1, which marks
                    // a quote spanning multiple segments.
                    if ((this.m_oQuote != null) && (this.m_oQuote.BusinessSegment > 0)) //Can't be "-1" for multiple
                    {
                        this.m_sBizSegmentCode = GetBusinessSegmentCode(this.m_oQuote.BusinessSegment);
                    }
                    else
                    {
                        this.m_sBizSegmentCode = "";
                    }
                    #endregion

                    #region Establish Translator
                    // The translator is created only when requested and the schema is 9.0 or
                    // newer. m_oTranslator stays null otherwise, and Dispose checks for that.
                    this.m_bEnableTranslator = (EnableTranslator
                        &&
                        (!(m_eCurrentSchemaVersion < DBSchemaVersions.Version_09_0)));
                    if (this.m_bEnableTranslator)
                    {
                        this.m_oTranslator = new Translator(this.pplusConn, false, null);
                        this.m_oTranslator.LoadAllTranslationData(this.ePKDataMethod, this.m_eCurrentSchemaVersion);
                    }
                    #endregion

                    #region Establish Dimension Pricing Version
                    this.m_bNewDimPricingTable = DimPricingTotalWidthAndHeightColumnExists();
                    #endregion

                }
                #endregion

                // Without an app config, RaptorDB use keeps the constructor default of false.
                if (AppConfig != null)
                {
                    this.m_bUseRaptorDB = AppConfig.UseRaptorDB;
                }

                // -1 marks that no windowset ID has been cached yet for serial charge offsets.
                this.m_iWSID = -1;
                DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
            }
        }
        /// <summary>
        /// Used for instantiating a LocalDataAccess object independent from a specific branch name
        /// </summary>
        public LocalDataAccess()
        {
            // The lock object must exist before anything else, because Initialize, Dispose,
            // DebugMode and OperatingPath all lock on it.
            m_oLocker = new object();
            if (NFRC_Cache == null)
            {
                NFRC_Cache = new ZALDETIACacheGeneric<NFRCQuestionSet, System.Tuple<CommonLibrary.NFRCCacheResults, List<CommonLibrary.NFRCAnswerValues>>>();
            }
            oCache = new ZALDETIACache();
            oParametricCache = new ZALDETIACache();
            libraryobject = null;
            debugmode = false;
            this.UserType = ManufacturerMeasurementTypes.Imperial;
            this.m_bNewDimPricingTable = false;//We cant know at this point, as we dont want to make a DB call.  Defaulting to false.
            m_TemplatedWindowCache = new ZALDETIACacheGeneric<string, AWindow>();
            m_LimValCache = new ZALDETIACacheGeneric<string, LimitationValueList>();
            m_CallSizeCache = new ZALDETIACacheGeneric<string, CallWidthToCallHeightList>();
            m_WindowsetCallSizeCache = new ZALDETIACacheGeneric<string, CallWidthToCallHeightList>();
            m_ExtraCallSizeCache = new ZALDETIACacheGeneric<string, DimensionAnswerTargetValueList>();
            m_OffsetCache = new ZALDETIACacheGeneric<string, DrawingOffsetList>();
            m_VMullCache = new ZALDETIACacheGeneric<int, Mull>();
            m_HMullCache = new ZALDETIACacheGeneric<int, Mull>();
            this.m_bInSunRoomConfigurator = false;
            this.m_lBrands = new BrandList();
            this.m_iCurrentBrandID = 0;
            this.ReportsCulture = System.Globalization.CultureInfo.InvariantCulture;
            m_bUseRaptorDB = false;
            this._NFRCValueLookupCache = new Dictionary<NFRCWindow, Dictionary<int, NFRCValue2>>();
            this._NFRCGroupCache = new Dictionary<NFRCWindow, List<NFRCGroup2>>();
            this.m_oDimAttrBestFitCache = new Dictionary<string, string>();
            this.m_oDimAttrSingleCache = new Dictionary<string, string>();
            this.m_oDimAttrSingleIDCache = new Dictionary<string, Guid>();
            // Default buffer size in MB, applied to SQLite connections only when buffer settings
            // are enabled in the app config.
            this.SQLiteBufferSize = 2;
        }

        #region Public Routines

        /// <summary>
        /// Returns the Brand Display Name for a given Brand ID
        /// </summary>
        [Obsolete("Avoid using brand display names from PK scripts since the brand display name and ID values can differ between environments. If needed, access the brand's display name through the Brands property on the ParadigmPlusAppConfig object instead.")]
        public string GetBrandDisplayName(int BrandID)
        {
            // Always returns "Unknown", whatever the BrandID.
            return "Unknown";
        }

        /// <summary>
        /// Returns the Brand details for a given Brand ID
        /// </summary>
        [Obsolete("Avoid using brand details from PK scripts, since the brand ID and other property values can differ between environments. If needed, access the brand's display name through the Brands property on the ParadigmPlusAppConfig object instead.")]
        public CommonLibrary.Brands.Brand GetBrand(int BrandID)
        {
            // Temporary - Return null so we don't break the build, since this really shouldn't be used any more
            return null;
        }


        #endregion

        /// <summary>
        /// Gets or sets the version information for this DataAccess object's PK file
        /// </summary>
        public TormeVex.PKDLLInfoByVersionList DLLList { get { return m_oPKDLLList; } set { m_oPKDLLList = value; } }

        /// <summary>
        /// Sets the PK Cache for pulling PK attribute data from
        /// </summary>
        public object PKDataCache
        {
            // Any non-null value that is not a PKDataCache throws InvalidCastException. Null
            // clears the cache reference.
            set { m_oPKDataCache = (PKDataCache)value; }
        }

        /// <summary>
        /// Gets whether or not the PK engine is creating the PK Cache file.
        /// </summary>
        public bool CreatingPKCache { get; set; }

        private IASIClassFactory moClassFactory;
        private User.clsUser oUser;

        #region Pricing Engine Cache Members
        private Dictionary<string, string> m_oDimAttrBestFitCache;
        private Dictionary<string, string> m_oDimAttrSingleCache;
        private Dictionary<string, Guid> m_oDimAttrSingleIDCache;
        #endregion

        /// <summary>
        /// Releases the connections and caches held by this data access object.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Teardown runs under the same lock as Initialize, so the two cannot interleave on
                // this instance.
                lock (m_oLocker)
                {
                    // References to shared or caller-owned objects are only dropped here. Objects
                    // this instance created are disposed.
                    m_oPKDataCache = null;
                    m_oQuote = null;
                    if (m_oAttributeTableThreeAttrKey != null)
                        m_oAttributeTableThreeAttrKey.Dispose();
                    if (m_oAttributeTableTwoAttrKey != null)
                        m_oAttributeTableTwoAttrKey.Dispose();
                    if (m_oTranslator != null)
                    {
                        m_oTranslator.Dispose();
                        m_oTranslator = null;
                    }
                    if (m_ProductGroups != null)
                    {
                        m_ProductGroups.Clear();
                        m_ProductGroups = null;
                        m_ProductGroupsByName = null;
                    }

                    DataAccessTraceHelper.AddDebugTrace(this.m_oAppConfig, m_cTracePrefix, "Dispose");

                    if (oCache != null)
                    {
                        oCache.Dispose();
                        oCache = null;
                    }
                    if (oParametricCache != null)
                    {
                        oParametricCache.Dispose();
                        oParametricCache = null;
                    }
                    if (m_TemplatedWindowCache != null)
                        m_TemplatedWindowCache.Dispose();
                    if (m_LimValCache != null)
                        m_LimValCache.Dispose();
                    if (m_CallSizeCache != null)
                        m_CallSizeCache.Dispose();
                    if (m_WindowsetCallSizeCache != null)
                        m_WindowsetCallSizeCache.Dispose();
                    if (m_ExtraCallSizeCache != null)
                        m_ExtraCallSizeCache.Dispose();
                    if (m_OffsetCache != null)
                        m_OffsetCache.Dispose();
                    if (m_VMullCache != null)
                        m_VMullCache.Dispose();
                    if (m_HMullCache != null)
                        m_HMullCache.Dispose();
                    if (m_WrapQACache != null)
                        m_WrapQACache.Dispose();
                    if (m_WindowSetCache != null)
                        m_WindowSetCache.Dispose();
                    // The engine library is disposed before the database connection it may have
                    // been using.
                    if (libraryobject != null)
                    {
                        libraryobject.Dispose();
                        libraryobject = null;
                    }
                    if (pplusConn != null)
                    {
                        pplusConn.Dispose();
                        pplusConn = null;
                    }
                    if (moClassFactory != null)
                    {
                        moClassFactory = null;
                    }
                    // Each per-brand data access is owned by this object and disposed with it.
                    // Every entry must implement IDisposable, or the cast throws partway through
                    // teardown.
                    if (m_dicBrandToDA != null)
                    {
                        foreach (IAppDataAccess brandDA in m_dicBrandToDA.Values)
                        {
                            ((IDisposable)brandDA).Dispose();
                        }
                        m_dicBrandToDA = null;
                    }

                    // Closes the trace that was opened by the AddDebugTrace call above.
                    DataAccessTraceHelper.EndDebugTrace(this.m_oAppConfig);
                }
            }
        }

        /// <summary>
        /// MDB files use a fixed password, while SQLite reads its password from PKInfo.dat. Any
        /// other provider type gets null.
        /// </summary>
        private string GetLocalDBPassword(string dbPath)
        {
            switch (m_ProviderType)
            {
                case DataProviderType.MDB:
                    return "<DB_PASSWORD>";
                case DataProviderType.SQLite:
                    return GetLocalDBPasswordForSQLLite(dbPath);
            }
            return null;
        }

        private string GetLocalDBPasswordForSQLLite(string dbPath)
        {
            string sPassword = string.Empty;
            // PKInfo.dat is looked for inside dbPath, so dbPath must be a folder. When the file is
            // missing, the password is an empty string rather than null.
            if (File.Exists(dbPath + ("\\" + "PKInfo.dat")))
            {
                // The decryption key is first run through the XOR routine from m_btPKDatKey; only
                // the decrypted file content becomes the password.
                sPassword = new Encryption(TormeVex.Security.XOREncryptorDecryptor.EncryptDecrypt(System.Text.UTF8Encoding.UTF8.GetString(this.m_btPKDatKey))).Decrypt(dbPath + ("\\" + "PKInfo.dat"));
            }
            return sPassword;
        }

        #region Filtered WindowsetID Cache
        private HashSet<int> m_FilteredWindowSetsCache;
        #endregion

        private PKDLLInfoByVersionList m_oPKDLLList = null;

        private bool m_bUseRaptorDB;
        private bool m_bLookedUpRaptorTwoKeyDBInfo;
        private bool m_bLookedUpRaptorThreeKeyDBInfo;
        private RaptorDBAttributeSchemaVersion m_eRaptorAttributeSchemaVersion = RaptorDBAttributeSchemaVersion.None;
        private RaptorDB.ARaptorDBString m_oAttributeTableThreeAttrKey;
        private RaptorDB.ARaptorDBString m_oAttributeTableTwoAttrKey;


        #region Serial Charge Offset Cache Members
        private int m_iWSID;
        #endregion
    }
}
