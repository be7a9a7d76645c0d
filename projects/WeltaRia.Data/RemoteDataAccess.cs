using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Data.SqlClient;
using System.Data;
using System.Windows;
using System.Web;
using WeltaRia.Data;
using System.Xml.Serialization;
using RaptorDB;
using System.Globalization;
using System.Security.Cryptography;
using TormeVex;
using TormeVex.ProductGroups;
using TormeVex.Quotation;
using ZALDETIA.StockUnitDataAccess;
using WeltaRia.Data.Cache;
using System.Runtime.Caching;
using System.Collections.Concurrent;
using CommonLibrary = TormeVex;

namespace WeltaRia.Data
{
    #region Nested Types

    #endregion

    public partial class RemoteDataAccess : IAppDataAccess, IDataAccess, ICloneable, IDisposable
    {
        #region Members

        #region Query Replacement Members
        
        #endregion

        #region Private Data Members

        //lookup used to look up valid filtering rules for a set of questions
        //each window or limitation rule has a set of questions that it is using for filtering
        //this is a look up from a set of used filtering questions to each question and it's

        private Dictionary<int, List<List<string>>> m_QuestionFilteringLookupTable = null;

        /// <summary>
        /// Guards Initialize and Dispose against running at the same time on one instance.
        /// </summary>
        private readonly object m_sLocker = new object();

        private ZALDETIACache oCache = new ZALDETIACache();
        private ZALDETIACache oParametricCache = new ZALDETIACache();
        private DateTime m_dtMarkupDate;
        private DateTime dtEffectiveDate;
        private ManufacturerMeasurementTypes m_eUserType;
        private ManufacturerMeasurementTypes m_eBackendType;
        private WebConfiguratorContext m_eWebContext;
        private bool? m_bIsNomenclatureBrand = null;

        private string m_sPKCustomSetupChargeName;

        private string sDataBaseLocation;
        private string m_sBrabeRenDB;
        private bool? m_IsCalnovioEnvironment;
        private string sSecurityXML;
        private string sAppPath;
        private int m_iPKVersion;
        private bool? m_IsPKVendorDB;
        private bool m_bNewDimPricingTable = false;
        private PKDataMethods ePKDataMethod;
        private CommonLibrary.ProductGroups.clsProductGroupsHelper m_oProductGroupHelper;
        private ParadigmPerformanceList ppl;
        private Hashtable m_ahPropertyBag;
        private Dictionary<int, RemoteDataAccess> m_dicBrandToDA;
        private List<BrandDataAccessInitialization> m_oBrandInitList;
        private List<int> m_oReferencedBrandIDs;
        private clsQuotation m_oQuote;
        private ConfigNameValue cnvList;
        private CommonLibrary.Preferences.clsPreferencesList preferences;
        private IASIClassFactory moClassFactory;
        private ZALDETIA.User.clsUser oUser;
        private AVSALibrary libraryobject = null;
        private ClientInfo oClientInfo;
        private DiscountInfoList m_oAvailableDiscounts;
        private PromotionList m_oAvailablePromotions;
        private AppliedPromotionList m_oAppliedPromotions;
        private WarrantyList m_oWarrantiesAvailable;
        private string m_sBizSegmentCode;
        private ParadigmPlusAppConfig m_oAppConfig;
        private Guid m_gClientID;
        private bool m_NoPkDLLs;
        private ManufacturerMeasurementTypes UserType = ManufacturerMeasurementTypes.Imperial;
        private PricingVersions m_ePricingVersion;
        private Dictionary<string, string> m_oDimAttrBestFitCache = new Dictionary<string, string>();
        private Dictionary<string, string> m_oDimAttrSingleCache = new Dictionary<string, string>();
        private Dictionary<string, Guid> m_oDimAttrSingleIDCache = new Dictionary<string, Guid>();
        private DimensionGroup m_oCachedWindowDimensionGroup;
        private WrappingQAGroup m_oCachedWrappingQAGroup;
        private GrilleQuestionGroup m_oCachedGrilleGroup;
        private Cache.FENMEROObjectCache m_oCache;
        private DataAccessCacheTimeToLiveSettings m_oCacheSettings;
        private DBSchemaVersions m_eCurrentSchemaVersion;
        private HashSet<int> m_FilteredWindowSetsCache;
        private Translator m_oTranslator;
        private bool m_bEnableTranslator;
        private Dictionary<string, List<GpsWindowSetMapping>> m_oGpsBackendNameToMappingCache;
        private Dictionary<int, Template> m_oSeriesFamilyCache;
        private Dictionary<string, string> m_oConfiguratorSettingsCache;
        private Dictionary<int, List<RetailProductCategoryMapping>> m_oRetailProductCategoryCache;
        private Dictionary<string, SGDataNode> _cachedSGEntries;
        private string sBasePath = "";
        private string privatepath = "";
        private Dictionary<string, EntryDoorGlassDefinition> m_dicEntryDoorGlassDefinitions = new Dictionary<string, EntryDoorGlassDefinition>();
        private Dictionary<string, Dictionary<Guid, List<EntryDoorGlassDefinition>>> m_dicMainGlassAnswersToEntryDoorGlassDefinitions = new Dictionary<string, Dictionary<Guid, List<EntryDoorGlassDefinition>>>();
        #endregion


        #region Product Groups
        private bool debugmode = false;

        /// <summary>
        /// The use product group dates for product group loading
        /// </summary>
        private bool? m_UsedProductGroupDatesForProductGroupLoading = null;

        private System.Collections.Hashtable m_ProductGroups = null;
        public System.Collections.Hashtable ProductGroups
        {
            get
            {
                EnsureProductGroupsLoaded();
                return m_ProductGroups;
            }
        }
        [NonSerialized()]
        IDictionary<string, CommonLibrary.ProductGroups.clsProductGroup> m_ProductGroupsByName = null;

        /// <summary>
        /// Loads product groups lazily on first access and reloads them only when the load mode has
        /// changed since the last load. For example, turning UseProductGroupDates on after a load
        /// with it off triggers one fresh database load.
        /// </summary>
        private void EnsureProductGroupsLoaded()
        {
            // Loading by product-group dates needs both the app config flag and client info,
            // because the client's ClientID is passed to the loader. If either is missing, the
            // empty-collection branch is used.
            var useProductGroupDatesForProductGroupLoading = m_oAppConfig != null && m_oAppConfig.UseProductGroupDates
                    && oClientInfo != null;

            // The stored flag starts as null, so the first call always differs from the computed
            // true or false and always loads.
            var needToReloadGroups = useProductGroupDatesForProductGroupLoading
                != m_UsedProductGroupDatesForProductGroupLoading;

            if (!needToReloadGroups) return;

            if (useProductGroupDatesForProductGroupLoading)
            {
                using (var conn = GetSQLConnection())
                {
                    // The helper fills the by-name dictionary and the used filter types through
                    // ref arguments, so all three fields come from one load.
                    m_ProductGroups = m_oProductGroupHelper.GetAllProductGroups(conn, oClientInfo.ClientID, true, out m_ProductGroupsByName, out m_UsedProductGroupObjectFilterTypes,
                        true, m_eCurrentSchemaVersion);
                }
            }
            else
            {
                // With date-based loading off, callers get empty collections and no filter types
                // rather than null.
                m_ProductGroups = new Hashtable();
                m_ProductGroupsByName = new Dictionary<string, CommonLibrary.ProductGroups.clsProductGroup>();
                m_UsedProductGroupObjectFilterTypes = LinkedObjectsForProductGroupsFlags.None;
            }

            // The mode is recorded only after loading succeeds. If GetAllProductGroups throws, the
            // flag stays as it was and the next access tries again.
            m_UsedProductGroupDatesForProductGroupLoading = useProductGroupDatesForProductGroupLoading;
        }

        CommonLibrary.CentralizedProductFiltering.CentralizedProductFilterRuleSet CentralizedProductFilterRules { get; set; }

        /// <summary>
        /// Returns 0 when there are no rules or the rule set is empty, so callers cannot tell "no
        /// rules" from version 0.
        /// </summary>
        public int GetCentralizedProductFilterRuleVersion()
        {
            // VersionNumber is read only when the set holds at least one rule.
            if (CentralizedProductFilterRules != null && CentralizedProductFilterRules.Count > 0)
            {
                return CentralizedProductFilterRules.VersionNumber;
            }
            return 0;
        }

        public IDictionary<string, CommonLibrary.ProductGroups.clsProductGroup> ProductGroupsByName
        {
            get
            {
                EnsureProductGroupsLoaded();
                return m_ProductGroupsByName;
            }
        }

        LinkedObjectsForProductGroupsFlags m_UsedProductGroupObjectFilterTypes;
        public LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes
        {
            get
            {
                EnsureProductGroupsLoaded();
                return m_UsedProductGroupObjectFilterTypes;
            }
        }
        #endregion


        int m_iWSID;
        bool m_bInSunRoomConfigurator = false;
        private PKDataCache m_oPKDataCache = null;

        #region caches

        private ZALDETIACacheGeneric<string, AWindow> m_TemplatedWindowCache = new ZALDETIACacheGeneric<string, AWindow>();

        private ZALDETIACacheGeneric<string, LimitationValueList> m_LimValCache = new ZALDETIACacheGeneric<string, LimitationValueList>();

        private ZALDETIACacheGeneric<string, CallWidthToCallHeightList> m_CallSizeCache = new ZALDETIACacheGeneric<string, CallWidthToCallHeightList>();

        private ZALDETIACacheGeneric<string, CallWidthToCallHeightList> m_WindowsetCallSizeCache = new ZALDETIACacheGeneric<string, CallWidthToCallHeightList>();

        private ZALDETIACacheGeneric<string, DimensionAnswerTargetValueList> m_ExtraCallSizeCache = new ZALDETIACacheGeneric<string, DimensionAnswerTargetValueList>();

        private ZALDETIACacheGeneric<string, DrawingOffsetList> m_OffsetCache = new ZALDETIACacheGeneric<string, DrawingOffsetList>();

        private ZALDETIACacheGeneric<int, Mull> m_VMullCache = new ZALDETIACacheGeneric<int, Mull>();

        /// <summary>
        /// Has no initializer; the constructor creates it.
        /// </summary>
        private ZALDETIACacheGeneric<NFRCQuestionSet, System.Tuple<NFRCCacheResults, List<NFRCAnswerValues>>> NFRC_Cache;

        private ZALDETIACacheGeneric<int, Mull> m_HMullCache = new ZALDETIACacheGeneric<int, Mull>();

        private ZALDETIACacheGeneric<int, QuestionGroupList> m_WrapQACache;

        private ZALDETIACacheGeneric<int, AWindowset> m_WindowSetCache;
#endregion

        #endregion

        #region Constructor

        public RemoteDataAccess()
        {
            // NFRC_Cache has no field initializer, so this check is always true in the constructor
            // and the cache is always created here with the argument 20.
            if (NFRC_Cache == null)
            {
                NFRC_Cache = new ZALDETIACacheGeneric<NFRCQuestionSet, System.Tuple<NFRCCacheResults, List<NFRCAnswerValues>>>(20);
            }
            // Reports use the invariant culture until a caller sets ReportsCulture.
            ReportsCulture = System.Globalization.CultureInfo.InvariantCulture;
        }

        #endregion

        #region Paradigm Plus Specific Methods
        /// <summary>
        /// Gets a fully constructed brand object from the current brand list if found. 
        /// </summary>
        /// <param name="BrandID"></param>
        /// <returns></returns>
        [Obsolete("Avoid using brand display names from PK scripts since the brand display name and ID values can differ between environments. If needed, access the brand's display name through the Brands property on the ParadigmPlusAppConfig object instead.")]
        public string GetBrandDisplayName(int BrandID)
        {
            // Always returns "Unknown", whatever the ID.
            return "Unknown";
        }

        /// <summary>
        /// Returns the Brand information for the brand with the given ID, or NULL of not found.
        /// </summary>
        /// <param name="BrandID"></param>
        /// <returns></returns>
        [Obsolete("Avoid using brand details from PK scripts, since the brand ID and other property values can differ between environments. If needed, access the brand's display name through the Brands property on the ParadigmPlusAppConfig object instead.")]
        public TormeVex.Brands.Brand GetBrand(int BrandID)
        {
            // Always returns null, whatever the ID.
            return null;
        }
        #endregion

        #region IDataAccess Members


        public object PKDataCache
        {
            set
            {
                // Write-only. A value that is not a PKDataCache throws InvalidCastException, while
                // null is accepted and clears the cache.
                m_oPKDataCache = (PKDataCache)value;
            }
        }

        public bool CreatingPKCache { get; set; }

        string m_sAppPath;
        string m_sAppMDBPath;
        string m_sConfiguratorPath;
        string m_sAppImagesPath;
        string m_sConfiguratorImagesPath;
        string m_sPKPath;
        string m_sPKMDBPath;
        string m_sConfiguratorImagesRelativePath;

        public string ConfiguratorImagesRelativePath
        {
            get { return m_sConfiguratorImagesRelativePath; }
            set { m_sConfiguratorImagesRelativePath = value; }
        }

        #region IDisposable Members

        public void Dispose()
        {
            Dispose(true);
        }

        /// <summary>
        /// All cleanup happens under m_sLocker, so it cannot interleave with Initialize on another
        /// thread.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                lock (m_sLocker)
                {
                    // The RaptorDB attribute tables are disposed first and set to null.
                    if (m_oAttributeTableThreeAttrKey != null)
                    {
                        m_oAttributeTableThreeAttrKey.Dispose();
                        m_oAttributeTableThreeAttrKey = null;
                    }
                    if (m_oAttributeTableTwoAttrKey != null)
                    {
                        m_oAttributeTableTwoAttrKey.Dispose();
                        m_oAttributeTableTwoAttrKey = null;
                    }

                    m_oPKDataCache = null;
                    m_oQuote = null; // not disposed, because client may want to use it after data access is disposed
                    if (m_oTranslator != null)
                    {
                        m_oTranslator.Dispose();
                        m_oTranslator = null;
                    }

                    #region dispose stuff from the CommonParadigmIDataAccess class
                    //This function does not guarantee that all objects are
                    //dispose that shoud be disposed, because there are still
                    //a lot of objects without dispose-functions.
  
                    if (m_ProductGroups != null)
                    {
                        // The hashtable is cleared before the fields are set to null.
                        m_ProductGroups.Clear();
                        m_ProductGroups = null;
                        m_ProductGroupsByName = null;
                    }

                    if (oCache != null)
                    {
                        oCache.Dispose();
                        oCache = null;
                    }
                    // These generic caches are disposed but their fields are left set.
                    if (m_TemplatedWindowCache != null)
                    {
                        m_TemplatedWindowCache.Dispose();
                    }
                    if (m_LimValCache != null)
                    {
                        m_LimValCache.Dispose();
                    }
                    if (m_CallSizeCache != null)
                    {
                        m_CallSizeCache.Dispose();
                    }
                    if (m_WindowsetCallSizeCache != null)
                    {
                        m_WindowsetCallSizeCache.Dispose();
                    }
                    if (m_ExtraCallSizeCache != null)
                    {
                        m_ExtraCallSizeCache.Dispose();
                    }
                    if (m_OffsetCache != null)
                    {
                        m_OffsetCache.Dispose();
                    }
                    if (m_VMullCache != null)
                    {
                        m_VMullCache.Dispose();
                    }
                    if (m_HMullCache != null)
                    {
                        m_HMullCache.Dispose();
                    }
                    if (m_WrapQACache != null)
                    {
                        m_WrapQACache.Dispose();
                    }
                    if (m_WindowSetCache != null)
                    {
                        m_WindowSetCache.Dispose();
                    }

                    if (oParametricCache != null)
                    {
                        oParametricCache.Dispose();
                        oParametricCache = null;
                    }

                    if (libraryobject != null)
                    {
                        libraryobject.Dispose();
                        libraryobject = null;
                    }

                    // The class factory is only released, not disposed.
                    if (moClassFactory != null)
                    {
                        moClassFactory = null;
                    }
                    // End of code from CommonParadigmIDataAccess
                    #endregion

                    #region Dispose other brand data accesses that were created
                    if (m_dicBrandToDA != null)
                    {
                        // Per-brand data accesses created by this instance are disposed with it,
                        // so each of them releases its own caches and translator.
                        foreach (RemoteDataAccess da in m_dicBrandToDA.Values)
                        {
                            da.Dispose();
                        }
                        m_dicBrandToDA = null;
                    }
                    #endregion
                }
            }
        }

        #endregion
        #endregion

        #region IDataAccess Members

        #region Stock Unit DataAccess

        public ZALDETIA.StockUnitDataAccess.IStockUnitDataAccess StockUnitDataAccess { get; private set; }

        #endregion

        #region Remote DataAccess Specific

        public TormeVex.AppliedPromotionList AppliedPromotions
        {
            get { return m_oAppliedPromotions; }
        }
        #endregion

        #endregion


        #region ICloneable Members

        /// <summary>
        /// True if this is a clone of another data access object.
        /// </summary>
        bool IsClone { get; set; }


        #endregion
       
        #region Remote Data Access

        /// <summary>
        /// Returns whether or not we should actively ignore any dlls because we know they will not execute correctly.
        /// </summary>
        public bool NoPkDLLs
        {
            get
            {
                return m_NoPkDLLs;
            }
            set
            {
                m_NoPkDLLs = value;
            }
        }



        /// <summary>
        /// True if this database has Return Service Days in DimensionRetailPricing. False if it has ReturnServicePrice.
        /// </summary>
        [Obsolete("Schema 3 is always used for a system using Calnovio.", true)]
        public bool UseFENMEROSchema
        {
            get
            {
                return true;
            }
        }

        public System.Globalization.CultureInfo ReportsCulture { get; set; }

        #endregion

        /// <summary>
        /// Returns the surface that the current instance of the PK Data Access layer is being used in
        /// </summary>
        /// <remarks>Returned information is used in the sales activity portion of configurator (see configuratorFinisher.aspx.cs and ConfiguratorFinisher.cs in the WindowClassLibrary)</remarks>
        public WebConfiguratorContext WebContext
        {
            get
            {
                return m_eWebContext;
            }
        }
        /// <summary>
        /// Initializes all the required infrastructure of this class
        /// with the given parameters.
        /// </summary>
        /// <param name="DataBaseLocation">MS-Access database location on disk 
        /// without the filename, but with a closing backslash.</param>
        /// <param name="preferences">The given list of preferences that should
        /// be remembered until further notice.</param>
        /// <param name="BrabeRenDB">BrabeRen database location on disk
        /// without the filname, but with a closing backslash.</param>
        /// <param name="oClassFactory">WeltaRia.IASIClassFactory instance.</param>
        /// <param name="UserObject">The current user object based on the configurator.</param>
        /// <param name="clientinfo">The source information of the data</param>
        /// <param name="paradigmPerformanceList">A possible instance of performance record list.</param>
        /// <param name="PKDataMethod">A flag to denote if the pk version data will be loaded from the database - as it will be in DBSchema3 or above</param> 
        /// <param name="AppConfig">Application configuration information</param> 
        /// <param name="PKVersion">The pk version to use</param>
        /// <param name="PropertyBag">Miscellaneous properties and their values if any.</param>
        /// <param name="EffectiveDate">The date to use for effective pricing</param>
        /// <param name="MarkupDate">The date to use for markups</param>
        /// <param name="EnableTranslator">
        /// True if the cad drawing translation data should be used.
        /// Remote data access won't set this flag to done, and will
        /// actively use it if set to true.
        /// </param>
        /// <param name="Quote">Current clsQuotation object for the customer who spawned this instance of data access</param>
        /// <param name="AvailableBrands">All the brands that PK is aware of and that can be accessed via data access</param>
        /// <param name="CurrentBrandID">The database ID for the brand that PK sees as current.</param>
        /// <param name="UserType">What measurement type to use for the end user.</param>
        /// <param name="BackendType">The underlying measurement type that PK backend is stored as(in terms of version data- not work space or other tables)</param>
        /// <param name="PKCustomSetupChargeName">The name of the charge to use for custom setup charges in PK develepment</param>
        /// <param name="StockUnitDA">ZALDETIA.StockUnitDataAccess.IStockUnitDataAccess instance.</param>
        /// <param name="SchemaVersion">Schema version for the database (this will be detected automatically, but may be passed in if already detected earlier to save processing).</param>
        public void Initialize
            (
            string DataBaseLocation
            , CommonLibrary.Preferences.clsPreferencesList preferences
            , string BrabeRenDB
            , string SecurityXML
            , IASIClassFactory oClassFactory
            , ZALDETIA.User.clsUser UserObject
            , ClientInfo clientinfo
            , ParadigmPerformanceList paradigmPerformanceList
            , PKDataMethods PKDataMethod
            , ParadigmPlusAppConfig AppConfig
            , int PKVersion
            , Hashtable PropertyBag
            , DateTime EffectiveDate
            , DateTime MarkupDate
            , bool EnableTranslator
            , clsQuotation Quote
            , CommonLibrary.Brands.BrandList AvailableBrands
            , int CurrentBrandID
            , ManufacturerMeasurementTypes UserType
            , ManufacturerMeasurementTypes BackendType
            , string PKCustomSetupChargeName
            , IStockUnitDataAccess StockUnitDA
            , DBSchemaVersions? SchemaVersion
            , DiscountInfoList discounts
            , PromotionList promotions
            , AppliedPromotionList appliedPromotions
            , WarrantyList warranties
            , DateTime productGroupDate
            , List<BrandDataAccessInitialization> referenceBrandSetupList
            , CommonLibrary.CentralizedProductFiltering.CentralizedProductFilterRuleSet centralizedProdFilterRules
            , TormeVex.WebConfiguratorContext webContext)
        {
            // The whole setup runs under m_sLocker, the same lock Dispose takes, so a concurrent
            // Dispose waits until the fields are consistent.
            lock (m_sLocker)
            {
                DatabasePath = DataBaseLocation;
                m_iCurrentBrandID = CurrentBrandID;
                m_lBrands = AvailableBrands;
                if (m_lBrands == null) //the case for non-multibrand apps, we pass empty list
                {
                    m_lBrands = new CommonLibrary.Brands.BrandList();
                }
                m_oBrandInitList = referenceBrandSetupList;
                // A new helper is created on each Initialize with the given product-group date.
                m_oProductGroupHelper = new CommonLibrary.ProductGroups.clsProductGroupsHelper(productGroupDate);
                CentralizedProductFilterRules = centralizedProdFilterRules;
                m_dtMarkupDate = MarkupDate;
                StockUnitDataAccess = StockUnitDA;
                m_oQuote = Quote;
                dtEffectiveDate = EffectiveDate;
                ppl = paradigmPerformanceList;
                m_oAppConfig = AppConfig;

                // The cache TTL settings are built from the app config before other loading
                // happens.
                m_oCacheSettings = new DataAccessCacheTimeToLiveSettings(m_oAppConfig);
                // The object cache is keyed by PK version and current brand, so it is rebuilt
                // whenever either changes through Initialize.
                m_oCache = new Cache.FENMEROObjectCache(PKVersion, CurrentBrandID);
                m_eWebContext = webContext;

                m_iPKVersion = PKVersion;

                m_ahPropertyBag = PropertyBag;

                ePKDataMethod = PKDataMethod;
                // Only the Unknown value triggers detection, and any explicit method passed in is
                // kept as given.
                if (ePKDataMethod == PKDataMethods.Unknown)
                {
                    ePKDataMethod = DeterminePKVersionAccess();
                }

                moClassFactory = oClassFactory;
                oClientInfo = clientinfo;
                m_oAvailableDiscounts = discounts;
                m_oAvailablePromotions = promotions;
                m_oAppliedPromotions = appliedPromotions;
                m_oWarrantiesAvailable = warranties;
                this.preferences = preferences;
                
                //The separate xml file section for the nomenclature
                sSecurityXML = SecurityXML;
                sDataBaseLocation = DataBaseLocation;
                
                // With no client info, m_gClientID keeps its previous value.
                if (clientinfo != null)
                    m_gClientID = clientinfo.ClientID;

                m_sBrabeRenDB = BrabeRenDB;

                oUser = UserObject;
                m_eUserType = UserType;
                m_sPKCustomSetupChargeName = PKCustomSetupChargeName;

                // Without a user object, cnvList is not set here and ConfigNameValues can return
                // null.
                if (oUser != null)
                {
                    cnvList = new ConfigNameValue(oUser.ConfiguratorSecurityXML);
                }

                m_iWSID = -1; //yet to be assigned in otw dll files

                // A clone takes the schema version and backend type as given and makes no database
                // calls. SchemaVersion must have a value here, or .Value throws
                // InvalidOperationException. The business segment code, translator and dim-pricing
                // column flag are not set on this path.
                if (IsClone)
                {
                    //if it's a clone the database type has already been detected from the original instance. This is the case when this is called from the clone method function.
                    m_eCurrentSchemaVersion = SchemaVersion.Value;
                    m_eBackendType = BackendType;
                }
                else
                {
                    using (System.Data.SqlClient.SqlConnection conn = GetSQLConnection()) 
                    {
                        //Determine the type of database, whether schema 2, 3, or 4 etc.... 
                        if (SchemaVersion.HasValue)
                        {
                            this.m_eCurrentSchemaVersion = SchemaVersion.Value;
                        }
                        else
                        {
                            m_eCurrentSchemaVersion = GetDBSchema(conn);
                        }

                        // From schema 42 up, the backend measurement type is read from the
                        // database. The BackendType argument is only a fallback when that load
                        // returns false.
                        if ((int)m_eCurrentSchemaVersion >= 42)
                        {
                            //in database versions 44 and up the back end measurement type is not driven by brand data in chlient logic (approach has moved to client config setting)
                            //but in versions 42-45 the back end measurement type is driven by data in the TemplateSettings table to allow it to be updated with the backend database version, 
                            //the last configured preferences
                            if (!LoadMeasurementType(ref m_eBackendType, conn))
                            {
                                m_eBackendType = BackendType; //if we fail to load from the backend use the given value, which was most likely set to always use the default because the client logic should have authoritative values for this in 44 and above
                            }
                        }
                        else // less than 42
                        {
                            m_eBackendType = BackendType;
                        }                        

                    
                        #region Load BusinessSegmentCode
                        // A missing quote or a business segment of zero or less gives an empty
                        // code, and no lookup is made.
                        if (Quote != null && Quote.BusinessSegment > 0)
                        {
                            m_sBizSegmentCode = this.GetBusinessSegmentCode(Quote.BusinessSegment, conn);
                        }
                        else
                        {
                            m_sBizSegmentCode = "";
                        }
                        #endregion
                    }

                    #region Translation
                    #endregion

                    #region Load translator

                    // Translation data is loaded only when requested and the schema is 9 or
                    // higher. On older schemas the flag is forced to false even if
                    // EnableTranslator is true.
                    m_bEnableTranslator = EnableTranslator && (int)m_eCurrentSchemaVersion >= 9;
                    if (m_bEnableTranslator)
                    {
                        m_oTranslator = new Translator(sDataBaseLocation, true, m_sBrabeRenDB);
                        // All translation data is loaded up front for the chosen PK data method
                        // and schema.
                        m_oTranslator.LoadAllTranslationData(ePKDataMethod, m_eCurrentSchemaVersion);
                    }

                    #endregion

                    #region ManufacturerData Update


                    // This runs after the using block, so the connection above is already disposed
                    // by then.
                    m_bNewDimPricingTable = DimPricingTotalWidthAndHeightColumnExists();
                    #endregion
                }



                // With no app config, m_bUseRaptorDB keeps its current value, which is false
                // unless set through UseRaptorDB.
                if (AppConfig != null)
                {
                    this.m_bUseRaptorDB = AppConfig.UseRaptorDB;
                }
            }
        }

        #region visual configurators

        /// <summary>
        /// Returns the security xml file read from users security path.
        /// </summary>
        public string UserSecurityXML
        {
            get
            {
                return this.sSecurityXML;
            }
        }

        /// <summary>
        /// Returns ConfigNameValue list if User Name XML (SecurityXML) got loaded without 
        /// any problem. Otherwise, it returns null.
        /// </summary>
        public ConfigNameValue ConfigNameValues
        {
            get
            {
                return this.cnvList;
            }
        }
        #endregion

        #region exposed properties
        /// <summary>
        /// The source information of the data.
        /// </summary>
        public ClientInfo SourceClient
        {
            get
            {
                return oClientInfo;
            }
        }

        /// <summary>
        /// The configuration parameters related to building this instance of the paradigm application.
        /// See <see cref="ParadigmPlusAppConfig"/> for detailed description of application parameters that are included.
        /// </summary>
        public ParadigmPlusAppConfig ParadigmPlusAppConfig
        {
            get
            {
                return this.m_oAppConfig;
            }
        }

        /// <summary>
        /// Returns the Paradigm Performance List related to a quote.
        /// </summary>
        public ParadigmPerformanceList ParadigmPerformanceList
        {
            get
            {
                return this.ppl;
            }
        }


        /// <summary>
        /// Returns the PKVersion this data access was initialized with.
        /// </summary>
        public int PKVersion
        {
            get
            {
                return this.m_iPKVersion;
            }
        }

        public DateTime EffectiveDate
        {
            get
            {
                return dtEffectiveDate;
            }
        }

        /// <summary>
        /// Returns the markup date used for pricing.
        /// </summary>
        public DateTime PricingDate
        {
            get
            {
                return this.m_dtMarkupDate;
            }
        }

        public DateTime MarkupDate
        {
            get
            {
                return this.m_dtMarkupDate;
            }
        }

        /// <summary>
        /// Starts empty and is set from DataBaseLocation in Initialize.
        /// </summary>
        private string m_sDatabasePath = string.Empty;
        private string DatabasePath
        {
            get
            {
                return m_sDatabasePath;
            }
            set
            {
                m_sDatabasePath = value;
            }
        }

        /// <summary>
        /// The measurement type to use for the user
        /// </summary>
        public ManufacturerMeasurementTypes UserMeasurementType
        {
            get
            {
                return m_eUserType;
            }
        }

        /// <summary>
        /// The measurement type that PK stores as the underlying measurement.
        /// </summary>
        public ManufacturerMeasurementTypes BackendMeasurementType
        {
            get
            {
                return m_eBackendType;
            }
        }

        /// <summary>
        /// The name of the charge to use for custom setup charges in PK development.
        /// </summary>
        public string PKCustomSetupChargeName
        {
            get
            {
                return m_sPKCustomSetupChargeName;
            }
        }

        /// <summary>
        /// Optimizes database query responses if the the configurator is being run specifically from the sun room configurator.
        /// </summary>
        public bool InSunRoomConfigurator
        {
            get
            {
                return m_bInSunRoomConfigurator;
            }
            // The setting is passed on to the library object when one exists. A library object
            // assigned later does not receive it from this setter.
            set
            {
                m_bInSunRoomConfigurator = value;
                if (libraryobject != null)
                {
                    libraryobject.InSunRoomConfigurator = value;
                }
            }
        }
        #endregion

        #region class objects
        public IASIClassFactory ClassFactory
        {
            get
            {
                return moClassFactory;
            }
        }
        #endregion

        #region IDataAccess Members


        /// <summary>
        /// Detected once per instance and cached in m_IsPKVendorDB. Schemas below 37 are never
        /// vendor databases and need no query.
        /// </summary>
        public bool IsPKVendorDatabase
        {
            get
            {
                if (!m_IsPKVendorDB.HasValue)
                {
                    if ((int)m_eCurrentSchemaVersion < 37)
                    {
                        m_IsPKVendorDB = false;
                    }
                    else
                    {
                        using (System.Data.SqlClient.SqlConnection sqlConn = GetSQLConnection())
                        {
                            // Schema 44 and up asks the IsPKVendorDatabase procedure, passing
                            // "Published" as @NAME and reading the bit from the @RESULT output
                            // parameter.
                            if ((int)m_eCurrentSchemaVersion >= 44)
                            {
                                System.Data.SqlClient.SqlCommand comm = new System.Data.SqlClient.SqlCommand("IsPKVendorDatabase", sqlConn);
                                comm.CommandType = CommandType.StoredProcedure;
                                System.Data.SqlClient.SqlParameter IsVendorDB_param = new System.Data.SqlClient.SqlParameter("@NAME", SqlDbType.NVarChar, 255);
                                IsVendorDB_param.Direction = ParameterDirection.Input;
                                IsVendorDB_param.Value = "Published";
                                System.Data.SqlClient.SqlParameter IsVendorDB_result = new System.Data.SqlClient.SqlParameter("@RESULT", SqlDbType.Bit);
                                IsVendorDB_result.Direction = ParameterDirection.Output;
                                comm.Parameters.Add(IsVendorDB_param);
                                comm.Parameters.Add(IsVendorDB_result);
                                comm.ExecuteNonQuery();
                                m_IsPKVendorDB = (bool)IsVendorDB_result.Value;
                            }
                            else
                            {
                                // Older schemas read the Published row from TemplateSettings
                                // directly. Only a value whose string form is "1" counts as
                                // vendor, so a missing row, NULL or any other value gives false.
                                object o = (new System.Data.SqlClient.SqlCommand("select [Value] from TemplateSettings with (NOLOCK) where [Name] = 'Published'", sqlConn).ExecuteScalar());
                                if (o != null && o.ToString() == "1")
                                    m_IsPKVendorDB = true;
                                else
                                    m_IsPKVendorDB = false;
                            }
                        }
                    }
                }
                return m_IsPKVendorDB.Value;
            }
        }

        public bool IsNomenclatureBrand
        {
            get
            {
                // Computed once through DataAccessStatic for CurrentBrandID and kept in
                // m_bIsNomenclatureBrand.
                if (!m_bIsNomenclatureBrand.HasValue)
                {
                    m_bIsNomenclatureBrand = DataAccessStatic.IsNomenclatureBrand(this.ParadigmPlusAppConfig, CurrentBrandID);
                }

                return m_bIsNomenclatureBrand.Value;
            }
        }

        private string NomenclatureVersion { get; set; }
        private bool DoesBrandUseNomenclatureValue { get; set; }
        private bool m_bUseRaptorDB = false;

        public bool UseRaptorDB
        {
            get
            {
                return m_bUseRaptorDB;
            }
            set
            {
                m_bUseRaptorDB = value;
            }
        }

        private bool m_bLookedUpRaptorTwoKeyDBInfo;
        private bool m_bLookedUpRaptorThreeKeyDBInfo;

        private RaptorDBAttributeSchemaVersion m_eRaptorAttributeSchemaVersion = RaptorDBAttributeSchemaVersion.Original;

        private RaptorDB.ARaptorDBString m_oAttributeTableThreeAttrKey = null;
        private RaptorDB.ARaptorDBString m_oAttributeTableTwoAttrKey = null;

        private LRUCache<float> m_oGlobalAttributeCache = null;
        CommonLibrary.PKDLLInfoByVersionList m_oPKDLLList;

        public CommonLibrary.PKDLLInfoByVersionList DLLList
        {
            get
            {
                return m_oPKDLLList;
            }
            set
            {
                m_oPKDLLList = value;
            }
        }

        #endregion

        #region NFRC Implementation

        /// <summary>
        /// Keyed by NFRCWindow, so lookups rely on that type's equality and hashing.
        /// </summary>
        Dictionary<NFRCWindow, Dictionary<int, NFRCValue2>> _NFRCValueLookupCache = new Dictionary<NFRCWindow, Dictionary<int, NFRCValue2>>();

        Dictionary<NFRCWindow, List<NFRCGroup2>> _NFRCGroupCache = new Dictionary<NFRCWindow, List<NFRCGroup2>>();

        NFRCRatingsDynamicTableColumnMappings m_oNFRCRatingsDynamicTableColumnList;


        #endregion

        #region Nomenclature

        //Prevent calcing with the information from other brands.
        NomenclatureVersionList m_oEffectiveNomenclatureVersions;

        Dictionary<int, List<string>> m_oWindowSetToNomenclatures;

        NomenclatureMappingRuleList m_oCachedMappingRules;

        int m_iCachedMappingRuleVersionID;

        /// <summary>
        /// Keyed by QAPair, so lookups rely on that type's equality and hashing.
        /// </summary>
        Dictionary<QAPair, NomenclatureMappingRuleList> m_oCachedMappingRulesPerAnswer;


        #endregion


        /// <summary>
        /// NameID type object with the name being the nomenclature version currently being used and ID being the database ID for that record.
        /// This allows us to avoid having to look up that value everytime we need it and gets reset if the currently cached 
        /// quotation is changed which could invalidate the cached value.
        /// </summary>
        CommonLibrary.NameValue.NameID m_oCachedNomenclatureVersionID;

        /// <summary>
        /// Starts as an empty list. Initialize replaces a null AvailableBrands with a new empty
        /// list, so this field is never left null by the code shown.
        /// </summary>
        CommonLibrary.Brands.BrandList m_lBrands = new CommonLibrary.Brands.BrandList();

        int m_iCurrentBrandID = 0;

        Dictionary<int, bool> m_oPKClientGroupingCache;

        List<TormeVex.DeferredConversionData> m_lDeferredConversionData;
    }
}
